/*
 * Declares an IUnknown-only COM interface with one SQL Server command operation, resetting the
 * command timeout.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("F036FDCD-B7BE-43C2-9CAC-223E56789EEE")]
    public interface ISqlCommandProxy
    {
        void ResetCommandTimeout();
    }
}
