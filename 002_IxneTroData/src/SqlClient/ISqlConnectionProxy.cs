/*
 * Declares an IUnknown-only COM interface that exposes SQL Server connection details and starts
 * named transactions, returning IDbTransactionProxy.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("F06A6175-62D9-4D7E-9B41-5D49BAE99F9F")]
    public interface ISqlConnectionProxy
    {
        int PacketSize { get; }
        string ServerVersion { get; }
        string WorkstationId { get; }

        IDbTransactionProxy BeginTransactionWithName(string TransactionName);

        /// <summary>
        /// The isolation level crosses COM as a plain integer.
        /// </summary>
        IDbTransactionProxy BeginTransactionWithIsoLevelAndName(int IsolationLevel, string TransactionName);
    }
}
