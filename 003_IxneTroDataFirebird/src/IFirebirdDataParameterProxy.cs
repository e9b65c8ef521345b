/*
 * Adds provider-specific parameter settings for COM clients. FbDbType and Charset are exchanged as
 * ints rather than enums, alongside a nullable flag.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("3B24BFE8-837E-4295-B155-4D69C7A98E9D")]
    public interface IFirebirdDataParameterProxy
    {
        int FbDbType { get; set; }

        bool IsNullable { get; set; }

        int Charset { get; set; }
    }
}
