/*
 * Binds the shared connection proxy to a SqlConnection and adds SQL Server read-only properties.
 * It also offers transactions that can carry a name, each returned as SqlTransactionProxy. Setting
 * EventHandler rewires StateChange and InfoMessage to the sink in the same way as the OleDb
 * connection proxy.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// COM class proxy for System.Data.SqlClient.SqlConnection
	/// </summary>
	[Guid("F5A45B92-0D16-4C8C-ADC0-BA2CC118FD0F")]
	public class SqlConnectionProxy : DbConnectionProxy, ISqlConnectionProxy
	{
		public SqlConnectionProxy()
		{
			m_DbConnection = new SqlConnection();
		}

		public override IDbConnectionEvents EventHandler 
		{
			get
			{
				return m_EventHandler;
			}
			set
			{
				// An early return on the same sink prevents a second subscription. The old
				// handlers are removed before the field changes, and null leaves the events
				// unsubscribed.
				if ( m_EventHandler == value ) return;
				if ( m_EventHandler != null )
				{
					if ( m_OnStateChange != null ) ((SqlConnection)m_DbConnection).StateChange -= m_OnStateChange;
					if ( m_OnInfoMessage != null ) ((SqlConnection)m_DbConnection).InfoMessage -= (SqlInfoMessageEventHandler)m_OnInfoMessage;
				}

				m_EventHandler = value;

				if ( m_EventHandler != null )
				{
					if ( m_OnStateChange == null ) m_OnStateChange = new StateChangeEventHandler(DoStateChange);
					((SqlConnection)m_DbConnection).StateChange += m_OnStateChange;
					if ( m_OnInfoMessage == null ) m_OnInfoMessage = new SqlInfoMessageEventHandler(DoInfoMessage);
					((SqlConnection)m_DbConnection).InfoMessage += (SqlInfoMessageEventHandler)m_OnInfoMessage;
				}
			}
		}

		public int PacketSize
		{
			get
			{
				// These three properties read straight from the SqlConnection; ServerVersion needs
				// the connection to be open.
				return ((SqlConnection)m_DbConnection).PacketSize;
			}
		}

		public string ServerVersion
		{
			get
			{
				return ((SqlConnection)m_DbConnection).ServerVersion;
			}
		}

		public string WorkstationId
		{
			get
			{
				return ((SqlConnection)m_DbConnection).WorkstationId;
			}
		}

		public override IDbTransactionProxy BeginTransaction()
		{
			return new SqlTransactionProxy(m_DbConnection.BeginTransaction());
		}

		public override IDbTransactionProxy BeginTransactionWithIsoLevel(int IsolationLevel)
		{
			return new SqlTransactionProxy(m_DbConnection.BeginTransaction((System.Data.IsolationLevel)IsolationLevel));
		}

		public IDbTransactionProxy BeginTransactionWithName(string TransactionName)
		{
			// The named overloads exist only on SqlConnection, hence the cast, and the name is
			// passed on as given.
			return new SqlTransactionProxy(((SqlConnection)m_DbConnection).BeginTransaction(TransactionName));
		}

		public IDbTransactionProxy BeginTransactionWithIsoLevelAndName(int IsolationLevel, string TransactionName)
		{
			return new SqlTransactionProxy(((SqlConnection)m_DbConnection).BeginTransaction((System.Data.IsolationLevel)IsolationLevel, TransactionName));
		}

		private void DoInfoMessage(object sender, SqlInfoMessageEventArgs e)
		{
			if ( m_EventHandler != null )
				m_EventHandler.InfoMessage(e.Source, 0, e.Message, e.Errors);
		}
    }
}
