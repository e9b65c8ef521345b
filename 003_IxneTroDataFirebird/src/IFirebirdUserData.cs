/*
 * Declares the user record passed to and from IFirebirdSecurity. FirebirdSecurity casts incoming
 * instances to FirebirdUserData, so a client's own implementation of this interface fails with
 * InvalidCastException.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("3FF3BEF2-7321-47C6-A45C-F623CA9FDFBA")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdUserData
    {
        string FirstName { get; set; }

        int GroupID { get; set; }

        string GroupName { get; set; }

        string LastName { get; set; }

        string MiddleName { get; set; }

        string RoleName { get; set; }

        int UserID { get; set; }
        string UserName { get; set; }
        string UserPassword { get; set; }
    }
}
