/*
 * Declares a read-only CommandPlan string for COM clients of a command. It has no setter, so
 * clients can only read the plan.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("85BE9271-8F46-46A0-B16E-BC25848E2729")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdCommandProxy
    {
        string CommandPlan { get; }
    }
}
