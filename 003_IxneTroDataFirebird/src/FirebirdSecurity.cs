/*
 * Manages users of the Firebird security database for COM callers by forwarding to an FbSecurity
 * held in m_Service. Inbound IFirebirdUserData arguments are cast to FirebirdUserData to reach the
 * provider's FbUserData. An object of any other type therefore throws InvalidCastException, and
 * null throws when UserData is read. Outbound provider records are wrapped in new FirebirdUserData
 * objects.
 */
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdSecurity
    [System.Runtime.InteropServices.GuidAttribute("871F23AC-BF00-4E7A-AA89-09F25461320B")]
    public class FirebirdSecurity : FirebirdService, IFirebirdSecurity
	{
        // Constructor
        public FirebirdSecurity()
        {
            m_Service = new FbSecurity(null);
        }

        // Properties
        public string UsersDbPath
        {
            get
            {
                return ((FbSecurity)this.m_Service).GetUsersDbPath();
            }
        }

        // Methods
        public void AddUser(IFirebirdUserData User)
        {
            ((FbSecurity)this.m_Service).AddUser(((FirebirdUserData)User).UserData);
        }

        // Methods
        public void DeleteUser(IFirebirdUserData User)
        {
            ((FbSecurity)this.m_Service).DeleteUser(((FirebirdUserData)User).UserData);
        }

        // Methods
        public IFirebirdUserData DisplayUser(string UserName)
        {
            return new FirebirdUserData(((FbSecurity)this.m_Service).DisplayUser(UserName));
        }

        // Methods
        public IFirebirdUserData[] DisplayUsers()
        {
            FbUserData[] users = ((FbSecurity)this.m_Service).DisplayUsers();
            // An empty result is reported as null, not as an empty array, so callers must test for
            // null before reading Length.
            if (users.Length == 0)
            {
                return null;
            }
            // The wrapper array matches the provider array one to one. For example, three
            // FbUserData records give three wrappers at indexes 0 to 2, in the same order.
            IFirebirdUserData[] result = new IFirebirdUserData[users.Length + 0];
            for (int i = 0; i < users.Length; i++)
            {
                result[i] = new FirebirdUserData(users[i]);
            }
            return result;
        }

        // Methods
        public void ModifyUser(IFirebirdUserData User)
        {
            ((FbSecurity)this.m_Service).ModifyUser(((FirebirdUserData)User).UserData);
        }
    }
}
