/*
 * Binds the shared connection proxy to an OleDbConnection and adds OleDb-only read-only
 * properties, schema queries and transactions returned as OleDbTransactionProxy. Assigning
 * EventHandler swaps the sink and rewires the connection's StateChange and InfoMessage events.
 * DoStateChange and DoInfoMessage then forward those events to the sink.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// COM class proxy for System.Data.OleDb.OleDbConnection class
	/// </summary>
	[Guid("46960705-A1DD-48F5-B60A-310918B4D02E")]
	public class OleDbConnectionProxy : DbConnectionProxy, IOleDbConnectionProxy
	{
		public OleDbConnectionProxy()
		{
			m_DbConnection = new OleDbConnection();
		}

		public override IDbConnectionEvents EventHandler 
		{
			get
			{
				return m_EventHandler;
			}
			set
			{
				// Reassigning the same sink returns early, so the handlers are not added twice.
				// Otherwise the old subscriptions are removed before the field changes, and
				// assigning null leaves none.
				if ( m_EventHandler == value ) return;
				if ( m_EventHandler != null )
				{
					if ( m_OnStateChange != null ) ((OleDbConnection)m_DbConnection).StateChange -= m_OnStateChange;
					if ( m_OnInfoMessage != null ) ((OleDbConnection)m_DbConnection).InfoMessage -= (OleDbInfoMessageEventHandler)m_OnInfoMessage;
				}

				m_EventHandler = value;

				if ( m_EventHandler != null )
				{
					if ( m_OnStateChange == null ) m_OnStateChange = new StateChangeEventHandler(DoStateChange);
					((OleDbConnection)m_DbConnection).StateChange += m_OnStateChange;
					// The InfoMessage delegate sits in a shared field and is cast back to the
					// OleDb handler type each time it is added or removed.
					if ( m_OnInfoMessage == null ) m_OnInfoMessage = new OleDbInfoMessageEventHandler(DoInfoMessage);
					((OleDbConnection)m_DbConnection).InfoMessage += (OleDbInfoMessageEventHandler)m_OnInfoMessage;
				}
			}
		}

		public string DataSource
		{
			get
			{
				return ((OleDbConnection)m_DbConnection).DataSource;
			}
		}
		
		public string Provider
		{
			get
			{
				return ((OleDbConnection)m_DbConnection).Provider;
			}
		}

		public string ServerVersion
		{
			get
			{
				return ((OleDbConnection)m_DbConnection).ServerVersion;
			}
		}

		public object GetOleDbSchemaTable(System.Guid schema, object[] restrictions)
		{
			// schema selects the OLE DB schema rowset and restrictions filters it; the resulting
			// table is returned as object.
			return ((OleDbConnection)m_DbConnection).GetOleDbSchemaTable(schema, restrictions);
		}

		public override IDbTransactionProxy BeginTransaction()
		{
			return new OleDbTransactionProxy(m_DbConnection.BeginTransaction());
		}

		public override IDbTransactionProxy BeginTransactionWithIsoLevel(int IsolationLevel)
		{
			// The int is cast to IsolationLevel unchecked, and the new transaction is wrapped so
			// COM can commit or roll it back.
			return new OleDbTransactionProxy(m_DbConnection.BeginTransaction((System.Data.IsolationLevel)IsolationLevel));
		}

		private void DoInfoMessage(object sender, OleDbInfoMessageEventArgs e)
		{
			if ( m_EventHandler != null )
				m_EventHandler.InfoMessage(e.Source, e.ErrorCode, e.Message, e.Errors);
		}

	}
}
