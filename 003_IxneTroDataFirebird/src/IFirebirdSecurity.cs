/*
 * Declares user management for COM clients. FirebirdSecurity casts every user argument to its own
 * FirebirdUserData type. DisplayUsers returns null, not an empty array, when there are no users.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("1CBB3FDC-6889-45D9-BBAD-DA7AFF13CCB1")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdSecurity
	{
        string UsersDbPath { get; }

        void AddUser(IFirebirdUserData User);
        void DeleteUser(IFirebirdUserData User);

        IFirebirdUserData DisplayUser(string UserName);

        IFirebirdUserData[] DisplayUsers();

        void ModifyUser(IFirebirdUserData User);
    }
}
