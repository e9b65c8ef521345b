/*
 * Declares read-only server information for COM clients. FirebirdServerProperties fetches each
 * value again on every read. ServerConfig returns a new FirebirdServerConfig whose setters throw
 * NotSupportedException.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("070BE9C7-E88B-41AD-9807-1DC679239895")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdServerProperties
    {
        int ConnectionCount { get; }

        string[] Databases { get; }

        string Implementation { get; }

        string LockManager { get; }
        string MessageFile { get; }

        string RootDirectory { get; }

        IFirebirdServerConfig ServerConfig { get; }

        string ServerVersion { get; }
    }
}
