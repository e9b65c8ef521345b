/*
 * Exposes the provider's FbConfiguration service to COM clients through IFirebirdConfiguration.
 * The constructor stores one FbConfiguration in the inherited m_Service field. Each method casts
 * that field back and makes a single forwarding call, with no checks of its own. Integers and
 * booleans reach the provider unchanged, except the shutdown mode. That mode is cast to
 * FbShutdownMode, and any int passes that cast, including values the enum does not name.
 */
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdConfiguration
    [System.Runtime.InteropServices.GuidAttribute("C31DB486-ECBD-4C3E-A00A-C0237DC04788")]
    public class FirebirdConfiguration: FirebirdService, IFirebirdConfiguration
    {
        // Constructor
        public FirebirdConfiguration()
        {
            // The FbConfiguration is built with a null argument, and nothing in this class
            // supplies connection settings. Every method relies on m_Service still holding an
            // FbConfiguration, because each cast throws InvalidCastException otherwise.
            m_Service = new FbConfiguration(null);
        }

        // Methods
        public void ActivateShadows()
        {
            ((FbConfiguration)this.m_Service).ActivateShadows();
        }

        // Methods
        public void DatabaseOnline()
        {
            ((FbConfiguration)this.m_Service).DatabaseOnline();
        }

        // Methods
        public void DatabaseShutdown(int Mode, int Seconds)
        {
            ((FbConfiguration)this.m_Service).DatabaseShutdown((FbShutdownMode)Mode, Seconds);
        }

        // Methods
        public void SetAccessMode(bool ReadOnly)
        {
            ((FbConfiguration)this.m_Service).SetAccessMode(ReadOnly);
        }

        // Methods
        public void SetForcedWrites(bool ForcedWrites)
        {
            ((FbConfiguration)this.m_Service).SetForcedWrites(ForcedWrites);
        }

        // Methods
        public void SetPageBuffers(int PageBuffers)
        {
            ((FbConfiguration)this.m_Service).SetPageBuffers(PageBuffers);
        }

        // Methods
        public void SetReserveSpace(bool ReserveSpace)
        {
            ((FbConfiguration)this.m_Service).SetReserveSpace(ReserveSpace);
        }

        // Methods
        public void SetSqlDialect(int SqlDialect)
        {
            ((FbConfiguration)this.m_Service).SetSqlDialect(SqlDialect);
        }

        // Methods
        public void SetSweepInterval(int SweepInterval)
        {
            ((FbConfiguration)this.m_Service).SetSweepInterval(SweepInterval);
        }
    }
}
