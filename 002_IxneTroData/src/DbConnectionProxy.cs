using System;
using System.Data;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
	/// <summary>
	/// Implemetation of IDbConnectionProxy interface.
	/// </summary>
	[Guid("D5D84210-450D-426C-8BB0-468E666E5A6B")]
	public class DbConnectionProxy : MarshalByRefObject, IDbConnectionProxy
	{
		public object Connection
		{
			get
			{
				if (m_DbConnection == null)
				{
					return null;
				}
				return m_DbConnection;
			}
		}


		/// <summary>
		/// The finalizer disposes the connection, closing it for anything else still holding the
		/// same object.
		/// </summary>
		~DbConnectionProxy()
		{
			// Only a sink that is set is cleared: the base class's setter throws
			// NotImplementedException, and an exception escaping the finalizer ends the process.
			if (EventHandler != null)
				EventHandler = null;
			if (m_DbConnection != null)
			{
				m_DbConnection.Dispose();
			}
		}

		/// <summary>
		/// Returns event handler.
		/// </summary>
		public virtual IDbConnectionEvents EventHandler
		{
			get
			{
				return null;
			}
			set
			{
				throw new NotImplementedException("Not implemented.");
			}
		}

		/// <summary>
		/// Returns or sets connection string.
		/// </summary>
		public string ConnectionString
		{
			get
			{
				if (m_DbConnection == null)
				{
					return "";
				}
				return m_DbConnection.ConnectionString;
			}
			set
			{
                if (m_DbConnection == null)
				{
					throw new Exception("Connection is not available.");
				}
				m_DbConnection.ConnectionString = value;
			}
		}
		
		/// <summary>
		/// Returns connection timeout.
		/// </summary>
		public int ConnectionTimeout
		{
			get
			{
				if (m_DbConnection == null)
				{
					return 0;
				}
				return m_DbConnection.ConnectionTimeout;
			}
		}
		
		/// <summary>
		/// Returns database name.
		/// </summary>
		public string Database
		{
			get
			{
				if (m_DbConnection == null)
				{
					return "";
				}
				return m_DbConnection.Database;
			}
		}

		/// <summary>
		/// Returns state.
		/// </summary>
		public int State
		{
			get
			{
				if (m_DbConnection == null)
				{
					return (int) System.Data.ConnectionState.Closed;
				}
				return (int) m_DbConnection.State;
			}
		}
		
		/// <summary>
		/// Opens connection.
		/// </summary>
		public void Open()
		{
			if (m_DbConnection != null)
			{
				m_DbConnection.Open();
			}
			else
			{
				throw new Exception("Connection is not available.");
			}
		}

		/// <summary>
		/// Closes connection.
		/// </summary>
		public void Close()
		{
			if (m_DbConnection != null)
			{
				m_DbConnection.Close();
			}
			else
			{
				throw new Exception("Connection is not available.");
			}
		}

		/// <summary>
		/// Changes current database.
		/// </summary>
		/// <param name="databaseName"></param>
		public void ChangeDatabase(string databaseName)
		{
			if (m_DbConnection != null)
			{
				m_DbConnection.ChangeDatabase(databaseName);
			}
			else
			{
				throw new Exception("Connection is not available.");
			}
		}

		/// <summary>
		/// Executes sql statement.
		/// </summary>
		/// <param name="CommandText">SQL Statement.</param>
		/// <returns>Number of affected records.</returns>
		public int ExecuteNonQuery(string CommandText)
		{
			if (m_DbConnection == null)
			{
				throw new Exception("Connection is not available.");
			}
			// The command is never disposed and gets no transaction, so it fails on providers that
			// require the active transaction to be set on commands.
			IDbCommand command = m_DbConnection.CreateCommand();
			command.CommandText = CommandText;
			return command.ExecuteNonQuery();
		}

		/// <summary>
		/// Executes sql statement and returns a single values.
		/// </summary>
		/// <param name="CommandText">SQL Statement.</param>
		/// <param name="result">A result value.</param>
		public void ExecuteScalar(string CommandText, out object result)
		{
            if (m_DbConnection == null)
			{
				throw new Exception("Connection is not available.");
			}
			IDbCommand command = m_DbConnection.CreateCommand();
			command.CommandText = CommandText;
			result = command.ExecuteScalar();
		}

		/// <summary>
		/// Executes sql statement and returns data reader.
		/// </summary>
		public IDataReaderProxy ExecuteReader(string CommandText, int CommandBehavior)
		{
			if (m_DbConnection == null)
			{
				throw new Exception("Connection is not available.");
			}
			IDbCommand command = m_DbConnection.CreateCommand();
			command.CommandText = CommandText;
			IDataReader reader = command.ExecuteReader((System.Data.CommandBehavior) CommandBehavior);
			if (reader != null)
			{
				// The reader proxy owns the reader; the caller must close it before using the
				// connection again.
				return new DataReaderProxy(reader);
			}
			return null;
		}

		/// <summary>
		/// Begin transaction with IsolationLevel.Unspecified.
		/// </summary>
		/// <returns>IDbTransaction object.</returns>
		public virtual IDbTransactionProxy BeginTransaction()
		{
            if (m_DbConnection == null)
			{
				throw new Exception("Connection is not available.");
			}
			return new DbTransactionProxy(m_DbConnection.BeginTransaction());
		}

		/// <summary>
		/// Begin transaction with specified IsolationLevel.
		/// </summary>
		/// <param name="IsolationLevel"></param>
		/// <returns>IDbTransaction obbject.</returns>
		public virtual IDbTransactionProxy BeginTransactionWithIsoLevel(int IsolationLevel)
		{
            if (m_DbConnection == null)
			{
				throw new Exception("Connection is not available.");
			}
			// The integer is cast to IsolationLevel without a check; providers reject values they
			// do not support.
			return new DbTransactionProxy(m_DbConnection.BeginTransaction((System.Data.IsolationLevel) IsolationLevel));
		}

		/// <summary>
		/// Internal event handler.
		/// </summary>
		protected void DoStateChange(object Sender, StateChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				m_EventHandler.StateChange((int) e.OriginalState, (int) e.CurrentState);
			}
		}

		/// <summary>
		/// Subclasses create and own the connection; the base class never assigns it.
		/// </summary>
		protected IDbConnection m_DbConnection = null;
		protected IDbConnectionEvents m_EventHandler = null;
		protected StateChangeEventHandler m_OnStateChange = null;
		protected object m_OnInfoMessage = null;
	}
}
