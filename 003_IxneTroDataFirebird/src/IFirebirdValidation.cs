/*
 * Declares the validation service for COM clients. Options carries FbValidationFlags as an int,
 * and Start runs the service.
 */
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("B5B73BEC-6189-426D-B79A-D4D6C7575824")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdValidation
    {
        int Options { get; set; }
        void Start();
    }
}
