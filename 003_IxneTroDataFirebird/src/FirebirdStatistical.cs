/*
 * Runs the provider's FbStatistical service for COM callers. Options passes the flags through as
 * an int, and Start calls Execute on the FbStatistical held in m_Service.
 */
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdStatistical
    [System.Runtime.InteropServices.GuidAttribute("C09EA0A7-B564-43D3-933B-016560AD6A6D")]
    public class FirebirdStatistical: FirebirdService, IFirebirdStatistical
	{
        // Constructor
        public FirebirdStatistical()
        {
            m_Service = new FbStatistical(null);
        }

        // Properties
        public int Options
        {
            get
            {
                // Options is cast between int and FbStatisticalFlags in both directions without
                // checks. Combined bits survive the round trip, and undefined values are accepted.
                return (int)((FbStatistical)this.m_Service).Options;
            }
            set
            {
                ((FbStatistical)this.m_Service).Options = (FbStatisticalFlags)value;
            }
        }

        // Methods
        public void Start()
        {
            ((FbStatistical)this.m_Service).Execute();
        }
    }
}
