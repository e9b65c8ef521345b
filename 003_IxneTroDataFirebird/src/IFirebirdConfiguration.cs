/*
 * Declares the configuration actions that FirebirdConfiguration forwards to the provider. Modes
 * and counts are plain ints and booleans rather than provider enums, so clients pass raw numbers.
 * The implementation casts DatabaseShutdown's Mode to FbShutdownMode.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("E09C5289-EE0E-457A-B7AC-213F2C598CF0")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdConfiguration
    {
        void ActivateShadows();
        void DatabaseOnline();
        void DatabaseShutdown(int Mode, int Seconds);
        void SetAccessMode(bool ReadOnly);

        void SetForcedWrites(bool ForcedWrites);
        void SetPageBuffers(int PageBuffers);

        void SetReserveSpace(bool ReserveSpace);

        void SetSqlDialect(int SqlDialect);
        void SetSweepInterval(int SweepInterval);
    }
}
