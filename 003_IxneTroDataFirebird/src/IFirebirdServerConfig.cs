using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    /// <summary>
    /// This is an IUnknown-based interface, and the property order fixes the vtable slots. The
    /// provider's server configuration is read-only: setters on the implementation throw.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("B92DD2D4-BF71-4884-BBE7-1623CFF8836B")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdServerConfig
    {
        int LockMemSize { get; set; }
        int LockSemCount { get; set; }
        int LockSignal { get; set; }
        int EventMemorySize { get; set; }
        int PrioritySwitchDelay { get; set; }
        int MinMemory { get; set; }
        int MaxMemory { get; set; }
        int LockGrantOrder { get; set; }
        int AnyLockMemory { get; set; }
        int AnyLockSemaphore { get; set; }
        int AnyLockSignal { get; set; }
        int AnyEventMemory { get; set; }
        int LockHashSlots { get; set; }
        int DeadlockTimeout { get; set; }
        int LockRequireSpins { get; set; }
        int ConnectionTimeout { get; set; }
        int DummyPacketInterval { get; set; }
        int IpcMapSize { get; set; }
        int DefaultDbCachePages { get; set; }
    }
}
