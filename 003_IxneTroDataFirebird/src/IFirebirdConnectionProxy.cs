/*
 * Declares Firebird-specific connection members for COM clients. They cover read-only connection
 * details, schema queries returning IDataTableProxy, creating and dropping databases by connection
 * string, pool clearing, and transaction starts returning IDbTransactionProxy.
 */
using System.Data;
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
    [System.Runtime.InteropServices.GuidAttribute("3E0C7D28-E7CC-41A9-A89D-11C445782734")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFirebirdConnectionProxy
    {
        string DataSource { get; }

        int PacketSize { get; }

        string ServerVersion { get; }

        IDataTableProxy GetSchema(string Name);

        IDataTableProxy GetSchemaWithRestrictions(string Name, string[] Restrictions);

        void CreateDatabase(string ConnectionString);

        void DropDatabase(string ConnectionString);

        void ClearPool();

        void ClearAllPools();

        /// <summary>
        /// COM has no method overloading, so each transaction-start variant carries its own name.
        /// Options and isolation level travel as plain ints.
        /// </summary>
        IDbTransactionProxy BeginTransactionWithOptions(int Options);

        IDbTransactionProxy BeginTransactionWithOptionsAndName(int Options, string Name);

        IDbTransactionProxy BeginTransactionWithIsoLevelAndName(int IsolationLevel, string Name);
        IDbTransactionProxy BeginTransactionWithName(string Name);
    }
}
