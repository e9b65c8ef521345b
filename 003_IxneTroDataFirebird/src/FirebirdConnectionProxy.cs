/*
 * Wraps an FbConnection behind the connection proxy contract and adds Firebird-only operations:
 * schema queries, database creation and removal, pool clearing, and transactions started with
 * Firebird options or names, each returned as a FirebirdTransactionProxy. Connection events reach
 * the caller only while an IDbConnectionEvents handler is set, and the EventHandler setter keeps
 * at most one subscription of each delegate on the connection. Database creation and removal take
 * a connection string, split it into key and value pairs, and rebuild it through
 * FbConnectionStringBuilder before the static FbConnection call.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;

namespace IxneTro.Data.Firebird
{
	[
	Guid("FAEDECE0-EAAA-487D-B04A-CFE9E6D32BD6")
	]
	public class FirebirdConnectionProxy : DbConnectionProxy, IFirebirdConnectionProxy
	{
		public FirebirdConnectionProxy()
		{
			m_DbConnection = new FirebirdSql.Data.FirebirdClient.FbConnection();
		}

		public override IDbConnectionEvents EventHandler
		{
			get 
			{
				return m_EventHandler;
			}
			set 
			{
				// Returning early on the same handler keeps the delegates from being added twice,
				// which would raise each event twice.
				if (m_EventHandler == value)
					return;

				// The old subscriptions come off before the swap, so setting null detaches both
				// events and leaves them off.
				if (m_EventHandler != null)
				{	
					if (m_OnStateChange != null)
						((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).StateChange -= m_OnStateChange;

					if (m_OnInfoMessage != null)
						((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).InfoMessage -= (EventHandler<FirebirdSql.Data.FirebirdClient.FbInfoMessageEventArgs>)m_OnInfoMessage;
				}
				m_EventHandler = value;
				if (m_EventHandler != null)
				{
					// Each delegate is built once and kept, so the instance that was added is the
					// one -= later removes.
					if (m_OnStateChange == null)
						m_OnStateChange = new StateChangeEventHandler(this.DoStateChange);
					((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).StateChange += m_OnStateChange;

					if (m_OnInfoMessage == null)
						m_OnInfoMessage = new EventHandler<FirebirdSql.Data.FirebirdClient.FbInfoMessageEventArgs>(this.DoInfoMessage);
					((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).InfoMessage += (EventHandler<FirebirdSql.Data.FirebirdClient.FbInfoMessageEventArgs>)m_OnInfoMessage;
				}
			}
		}

		public string DataSource
		{
			get
			{
				return ((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).DataSource;
			}
		}

		public int PacketSize
		{
			get
			{
				return ((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).PacketSize;
			}
		}

		public string ServerVersion
		{
			get
			{
				return ((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).ServerVersion;
			}
		}

		public IDataTableProxy GetSchema(string Name)
		{
			// A null or empty name asks for the list of schema collections; any other name asks
			// for that collection.
			if (Name == null || Name == "")
				return new DataTableProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).GetSchema());
			else
				return new DataTableProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).GetSchema(Name));
		}
		
		public IDataTableProxy GetSchemaWithRestrictions(string Name, string[] Restrictions)
		{
			return new DataTableProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).GetSchema(Name, Restrictions));
		}

		private void DoInfoMessage(object sender, FirebirdSql.Data.FirebirdClient.FbInfoMessageEventArgs e)
		{
			if (m_EventHandler != null)
				m_EventHandler.InfoMessage("", 0, e.Message, new List<FbError>(e.Errors));
		}

		private Hashtable ConnectionStringToHashtable(String ConnectionString)
		{
			Hashtable Result = new Hashtable();
			String cs = ConnectionString;
			// Example: " Database = a.fdb ; ;user=u" splits into three pieces; the blank piece is
			// skipped, and the table gets Database→a.fdb and user→u with spaces trimmed. A piece
			// with no '=' or starting with '=' is skipped, and a repeated key makes Hashtable.Add
			// throw ArgumentException.
			String[] kvs = cs.Split(new char[] {';'});
			foreach (String kv in kvs)
			{
				if (kv == null)
					continue;
				String k = kv.Trim();
				if (k.Length == 0)
					continue;
				int i = k.IndexOf('=');
				if (i < 1)
					continue;
				String key = k.Substring(0, i).Trim();
				String value = k.Substring(i+1).Trim();
				Result.Add(key, value);
			}
			return Result;
		}

		/// <summary>
		/// The provider takes the parameters back as a connection string.
		/// </summary>
		private static String HashtableToConnectionString(Hashtable Values)
		{
			FbConnectionStringBuilder Result = new FbConnectionStringBuilder();
			foreach (DictionaryEntry kv in Values)
				Result.Add((String)kv.Key, kv.Value);
			return Result.ToString();
		}

		public void CreateDatabase(String ConnectionString)
		{
			// The string goes through ConnectionStringToHashtable and back out of
			// FbConnectionStringBuilder, so the provider receives the builder's own formatting of
			// the same pairs.
			FirebirdSql.Data.FirebirdClient.FbConnection.CreateDatabase(HashtableToConnectionString(ConnectionStringToHashtable(ConnectionString)));
		}

		public void DropDatabase(String ConnectionString)
		{
			FirebirdSql.Data.FirebirdClient.FbConnection.DropDatabase(HashtableToConnectionString(ConnectionStringToHashtable(ConnectionString)));
		}

		public void ClearPool()
		{
			FirebirdSql.Data.FirebirdClient.FbConnection.ClearPool((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection);
		}

		public void ClearAllPools()
		{
			FirebirdSql.Data.FirebirdClient.FbConnection.ClearAllPools();
		}

		public override IDbTransactionProxy BeginTransaction()
		{
			if (m_DbConnection == null)
				throw new Exception("Connection is not available.");
			return new FirebirdTransactionProxy(((IDbConnection)m_DbConnection).BeginTransaction());
		}
		public IDbTransactionProxy BeginTransactionWithOptions(int Options)
		{
			if (m_DbConnection == null)
				throw new Exception("Connection is not available.");
			// Options is cast unchecked to FbTransactionBehavior, so a caller passes the flag
			// values combined as one int, and nothing checks them here.
			return new FirebirdTransactionProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).BeginTransaction(new FbTransactionOptions { TransactionBehavior = (FbTransactionBehavior)Options }));
		}
		public IDbTransactionProxy BeginTransactionWithOptionsAndName(int Options, String Name)
		{
			if (m_DbConnection == null)
				throw new Exception("Connection is not available.");
			return new FirebirdTransactionProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).BeginTransaction(new FbTransactionOptions { TransactionBehavior = (FbTransactionBehavior)Options }, Name));
		}
		public IDbTransactionProxy BeginTransactionWithIsoLevelAndName(int IsolationLevel, String Name)
		{
			if (m_DbConnection == null)
				throw new Exception("Connection is not available.");
			// The int is cast to System.Data.IsolationLevel with no range check.
			return new FirebirdTransactionProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).BeginTransaction((IsolationLevel)IsolationLevel, Name));
		}
		public IDbTransactionProxy BeginTransactionWithName(String Name)
		{
			if (m_DbConnection == null)
				throw new Exception("Connection is not available.");
			return new FirebirdTransactionProxy(((FirebirdSql.Data.FirebirdClient.FbConnection)m_DbConnection).BeginTransaction(Name));
		}
	}
}
