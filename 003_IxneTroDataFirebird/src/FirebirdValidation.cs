/*
 * Runs the provider's FbValidation service for COM callers. Options passes the flags through as an
 * int, and Start calls Execute on the FbValidation held in m_Service.
 */
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdValidation
    [System.Runtime.InteropServices.GuidAttribute("3B0C03AE-9836-43A1-875F-1BB1CB528510")]
    public class FirebirdValidation: FirebirdService, IFirebirdValidation
    {
        // Constructor
        public FirebirdValidation()
        {
            m_Service = new FbValidation(null);
        }

        // Properties
        public int Options
        {
            get
            {
                // Options is cast between int and FbValidationFlags in both directions without
                // checks. Combined bits survive the round trip, and undefined values are accepted.
                return (int)((FbValidation)this.m_Service).Options;
            }
            set
            {
                ((FbValidation)this.m_Service).Options = (FbValidationFlags)value;
            }
        }

        // Methods
        public void Start()
        {
            ((FbValidation)this.m_Service).Execute();
        }
    }
}
