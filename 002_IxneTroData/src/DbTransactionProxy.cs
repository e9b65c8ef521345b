using System;
using System.Runtime.InteropServices;

using System.Data;

namespace IxneTro.Data
{
	/// <summary>
	/// COM class proxy for System.Data.DbTransaction
	/// </summary>
	[Guid("5159B1A2-F4D8-45D0-8DB0-8BB5C1448211")]
	public class DbTransactionProxy : System.MarshalByRefObject, IDbTransactionProxy
	{
        /// <summary>
        /// The wrapped transaction is disposed by the finalizer whether or not it was committed or
        /// rolled back.
        /// </summary>
        [ComVisible(false)]
        protected System.Data.IDbTransaction m_DbTransaction = null;

		/// <summary>
		/// Create a new instance of DbTransactionProxy class using an passed Transaction object interface.
		/// </summary>
		public DbTransactionProxy(System.Data.IDbTransaction transaction)
			: base()
		{
			m_DbTransaction = transaction;
		}

		/// <summary>
		/// Runs on the finalizer thread, at a time the garbage collector chooses.
		/// </summary>
		~DbTransactionProxy()
		{
			if ( m_DbTransaction != null )
				m_DbTransaction.Dispose();
		}

		#region IDbTransactionProxy Members

		public object Transaction 
		{ 
			get 
			{
				return m_DbTransaction;
			}
		}

		public int IsolationLevel
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				return (int)m_DbTransaction.IsolationLevel;
			}
		}

		public void Commit()
		{
			m_DbTransaction.Commit();
		}

		public void Rollback()
		{
			m_DbTransaction.Rollback();
		}
		#endregion

	}
}
