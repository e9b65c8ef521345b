using System;
using System.Runtime.InteropServices;

using IxneTro.Data;
using System.Data;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// COM class proxy for System.Data.OleDb.OleDbTransaction
	/// </summary>
	[Guid("0393006E-F5E3-41E6-B102-08D4F100CE2C")]
	public class OleDbTransactionProxy : DbTransactionProxy, IOleDbTransactionProxy
	{
		/// <summary>
		/// Create a new instance of OleDbTransactionProxy class with a passed transaction object.
		/// </summary>
		public OleDbTransactionProxy(System.Data.IDbTransaction transaction) : base(transaction)
		{			
		}

		/// <summary>
		/// Begin starts a nested transaction inside this one, where the provider supports it. The
		/// returned nested transaction object is discarded.
		/// </summary>
		public void BeginTransaction()
		{
			((OleDbTransaction)m_DbTransaction).Begin();
		}

		public void BeginWithIsoLevel(int IsolationLevel)
		{
			((OleDbTransaction)m_DbTransaction).Begin((System.Data.IsolationLevel)IsolationLevel);
		}
	}
}
