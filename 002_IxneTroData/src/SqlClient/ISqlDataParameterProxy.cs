/*
 * Declares an IUnknown-only COM interface for SQL Server-specific parameter settings.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("4D9582BE-BCCF-4772-98D6-36E4F4BC6F22")]
    public interface ISqlDataParameterProxy
    {
        /// <summary>
        /// Typed as int rather than an enum, so callers get and set numeric values.
        /// </summary>
        int SqlDbType { get; set; }

        bool IsNullable { get; set; }

        int Offset { get; set; }
    }
}
