using System;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.InteropServices;

namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// This object represents the .NET SqlTransaction wrapped by a COM object
	/// and implements method not implemented by base DbTransactionProxy.
	/// </summary>
	[Guid("68ACE5F0-AD27-41BD-9C28-EEE1D3312EC0")]
	public class SqlTransactionProxy : DbTransactionProxy, ISqlTransactionProxy
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public SqlTransactionProxy(IDbTransaction transaction) : base(transaction)
		{
		}


		/// <summary>
		/// Represents .NET SqlTransaction.Rollback() method overloaded by
		/// tranasction name.
		/// </summary>
		public void RollbackWithName(string TransactionName)
		{
		    ((SqlTransaction)m_DbTransaction).Rollback(TransactionName);
		}
		
		/// <summary>
		/// Represents .NET SqlTransaction.Save method.
		/// </summary>
		public void Save(string SavePointName) 
		{
		    ((SqlTransaction)m_DbTransaction).Save(SavePointName);
		}		
	}
}
