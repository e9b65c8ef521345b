/*
 * Declares an IUnknown-only COM interface for SQL Server transaction savepoints and rolling back
 * to a named point.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("27616EE9-ADD7-4427-8EBF-8077F458271A")]
    public interface ISqlTransactionProxy
    {
        void RollbackWithName(string TransactionName);

        void Save(string SavePointName);
    }
}
