/*
 * Declares the COM-facing log service. Its only member, Start, is implemented by FirebirdLog by
 * running the provider's FbLog.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("3B96A8AF-D1F2-4818-90E1-333DB3975C7A")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdLog
    {
        void Start();
    }
}
