/*
 * Extends the transaction proxy with Firebird-only operations: commit and rollback that retain the
 * transaction, and named savepoints set with Save and rolled back to with RollbackToSavePoint.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;

namespace IxneTro.Data.Firebird
{
	[
	Guid("0A617B2D-11BC-4BBE-88CC-BFD222D81541")
	]
	public class FirebirdTransactionProxy : DbTransactionProxy, IFirebirdTransactionProxy
	{
		public FirebirdTransactionProxy(IDbTransaction transaction) : base(transaction)
		{}
		
		/// <summary>
		/// Each method casts the wrapped transaction to FbTransaction, so a proxy built from
		/// another provider's transaction throws InvalidCastException only when one of these
		/// methods is called.
		/// </summary>
		public void CommitRetaining()
		{
			((FirebirdSql.Data.FirebirdClient.FbTransaction)m_DbTransaction).CommitRetaining();
		}
		public void RollbackToSavePoint(String SavePointName)
		{
			((FirebirdSql.Data.FirebirdClient.FbTransaction)m_DbTransaction).Rollback(SavePointName);
		}
		public void RollbackRetaining()
		{
			((FirebirdSql.Data.FirebirdClient.FbTransaction)m_DbTransaction).RollbackRetaining();
		}
		public void Save(String SavePointName)
		{
			((FirebirdSql.Data.FirebirdClient.FbTransaction)m_DbTransaction).Save(SavePointName);
		}
	}
}
