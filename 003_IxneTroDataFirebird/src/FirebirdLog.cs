/*
 * Wraps the provider's FbLog service for COM. Start runs Execute on the FbLog that the constructor
 * stored in m_Service.
 */
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdLog
    [System.Runtime.InteropServices.GuidAttribute("F024B1D0-AC4D-488E-880D-E89EA2270F42")]
    public class FirebirdLog: FirebirdService, IFirebirdLog
    {
        // Constructor
        public FirebirdLog()
        {
            m_Service = new FbLog(null);
        }

        // Methods
        public void Start()
        {
            ((FbLog)this.m_Service).Execute();
        }
    }
}
