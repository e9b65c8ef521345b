/*
 * Declares general service members for COM clients: connection Parameters, a query buffer size and
 * a read-only int State. Output is reported one line at a time through GetNextLine's out parameter
 * and bool result, and Close is also declared.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("9F6572FE-B66B-40CE-862B-D0D5430CB450")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdService
    {
        IFirebirdServiceParameters Parameters { get; set; }
        int QueryBufferSize { get; set; }
        int State { get; }

        bool GetNextLine(out string line);
        void Close();
    }
}
