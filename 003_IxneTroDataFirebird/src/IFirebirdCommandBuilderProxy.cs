/*
 * Declares one COM-visible property, the command builder's timestamp column name. The GUID and the
 * IUnknown layout identify the interface to COM clients.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("4871E310-742A-4133-A2EF-A189E00C11F4")]
    public interface IFirebirdCommandBuilderProxy
    {
        string TimestampColumnName { get; set; }
    }
}
