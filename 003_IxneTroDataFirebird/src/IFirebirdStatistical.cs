/*
 * Declares the statistics service for COM clients. Options carries FbStatisticalFlags as an int,
 * and Start runs the service.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("60173D88-4C14-4A58-A152-036330640306")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdStatistical
    {
        int Options { get; set; }
        void Start();
    }
}
