using System;
using System.Data;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
	/// <summary>
	/// Implementation of IDbCommandProxy.
	/// </summary>
	[Guid("29932D64-72AB-4E14-977E-44452E2CF706")]
	public class DbCommandProxy: MarshalByRefObject, IDbCommandProxy
	{
		/// <summary>
		/// The finalizer disposes the wrapped command, so the Command object must not be used after
		/// this proxy is collected.
		/// </summary>
		~DbCommandProxy()
		{
			if (m_DbCommand != null)
			{
				m_DbCommand.Dispose();
			}
		}

		// Implementation of IDbCommandProxy.

		/// <summary>
		/// Returns IDbCommand.
		/// </summary>
		public object Command
		{
			get { return m_DbCommand; }
		}

		/// <summary>
		/// Holds SQL Statement.
		/// </summary>
		public string CommandText
		{
			get
			{
				// Getters give neutral defaults when there is no command, while setters and
				// execution throw.
				if (m_DbCommand == null)
				{
					return "";
				}
				return m_DbCommand.CommandText;
			}
			set
			{
                if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				m_DbCommand.CommandText = value;
			}
		}

		/// <summary>
		/// Holds timeout in seconds.
		/// </summary>
		public int CommandTimeout
		{
			get
			{
				if (m_DbCommand == null)
				{
					return 0;
				}
				return m_DbCommand.CommandTimeout;
			}
			set
			{
				if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				m_DbCommand.CommandTimeout = value;
			}
		}

		/// <summary>
		/// Holds command type.
		/// </summary>
		public int CommandType
		{
			get
			{
				if (m_DbCommand == null)
				{
					return (int) System.Data.CommandType.Text;
				}
				return (int) m_DbCommand.CommandType;
			}
			set
			{
				if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				m_DbCommand.CommandType = (System.Data.CommandType) value;
			}
		}

		/// <summary>
		/// Holds UpdatedRowSource.
		/// </summary>
		public int UpdatedRowSource
		{
			get
			{
				if (m_DbCommand == null)
				{
					return (int) System.Data.UpdateRowSource.None;
				}
				return (int) m_DbCommand.UpdatedRowSource;
			}
			set
			{
				if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				m_DbCommand.UpdatedRowSource = (System.Data.UpdateRowSource) value;
			}
		}

		/// <summary>
		/// Holds database connection.
		/// </summary>
		public object Connection
		{
			get
			{
				if (m_DbCommand == null)
				{
					return null;
				}
				return m_DbCommand.Connection;
			}
			set
			{
                if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				m_DbCommand.Connection = (IDbConnection) value;
			}
		}

		/// <summary>
		/// Holds transaction object.
		/// </summary>
		public object Transaction
		{
			get
			{
				if (m_DbCommand == null)
				{
					return null;
				}
				return m_DbCommand.Transaction;
			}
			set
			{
				if (m_DbCommand == null)
				{
					throw new Exception("Command is not available.");
				}
				// A null value clears the transaction. Both a raw transaction and a transaction
				// proxy are accepted.
				if (value == null)
				{
					m_DbCommand.Transaction = (IDbTransaction) value;
					return;
				}
				if (value is IDbTransaction)
				{
					m_DbCommand.Transaction = (IDbTransaction) value;
					return;
				}
				if (value is IDbTransactionProxy)
				{
					m_DbCommand.Transaction = (IDbTransaction) ((IDbTransactionProxy) value).Transaction;
					return;
				}
			}
		}

		/// <summary>
		/// Executes sql statement.
		/// </summary>
		/// <returns>Number of records affected.</returns>
		public int ExecuteNonQuery()
		{
			if (m_DbCommand == null)
			{
				throw new Exception("Command is not available.");
			}
			return m_DbCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Executes command and returns first column of first row in result set.
		/// </summary>
		/// <returns>Returned first column of first row.</returns>
		public void ExecuteScalar(out object result)
		{
			if (m_DbCommand == null)
			{
				throw new Exception("Command is not available.");
			}
			result = m_DbCommand.ExecuteScalar();
		}

		/// <summary>
		/// Executes command that returns a data reader.
		/// </summary>
		/// <returns>Data reader object.</returns>
		public IDataReaderProxy ExecuteDataReader(int CommandBehavior)
		{
			// There is no null check here, unlike the other members; a missing command gives
			// NullReferenceException.
			return new DataReaderProxy(m_DbCommand.ExecuteReader((System.Data.CommandBehavior) CommandBehavior));
		}

		/// <summary>
		/// Cancels command.
		/// </summary>
		public void Cancel()
		{
			if (m_DbCommand == null)
			{
				throw new Exception("Command is not available.");
			}
			m_DbCommand.Cancel();
		}

		/// <summary>
		/// Prepares command.
		/// </summary>
		public void Prepare()
		{
			if (m_DbCommand == null)
			{
				throw new Exception("Command is not available.");
			}
			m_DbCommand.Prepare();
		}

		/// <summary>
		/// This method is used for creating proxy object for parameter. Should be overriden by descendant.
		/// </summary>
		/// <param name="Parameter">DB specific parameter.</param>
		/// <returns>Proxy object for parameter.</returns>
		public virtual IDbDataParameterProxy CreateParameterProxyObject(IDbDataParameter Parameter)
		{
			// The base wrapper fits any provider; subclasses return provider-specific proxies.
			return new DbDataParameterProxy(Parameter);
		}

		/// <summary>
		/// Creates and adds new parameter.
		/// </summary>
		/// <returns>Parameter object.</returns>
		public IDbDataParameterProxy CreateAndAddParameter()
		{
			IDbDataParameter p = m_DbCommand.CreateParameter();
			m_DbCommand.Parameters.Add(p);
			// A fresh proxy is built on each call, so the same parameter may have several proxy
			// objects.
			return CreateParameterProxyObject(p);
		}

		/// <summary>
		/// Removes parameter from parameters.
		/// </summary>
		/// <param name="Parameter">Parameter.</param>
		public void RemoveParameter(object Parameter)
		{
			// Contains is checked first so removing an unknown parameter does nothing instead of
			// throwing.
			if (m_DbCommand.Parameters.Contains(Parameter))
			{
				m_DbCommand.Parameters.Remove(Parameter);
			}
		}

		/// <summary>
		/// Inserts parameter into parameters.
		/// </summary>
		/// <param name="Index">Parameter index.</param>
		/// <param name="Parameter">Parameter.</param>
		public void InsertParameter(int Index, object Parameter)
		{
			m_DbCommand.Parameters.Insert(Index, Parameter);
		}

		/// <summary>
		/// Clears parameters collection.
		/// </summary>
		public void ClearParameters()
		{
			m_DbCommand.Parameters.Clear();
		}

		/// <summary>
		/// This method is called after clear parameters in derive parameters. This method should be override by descendant.
		/// </summary>
		public virtual void DoDeriveParameters()
		{
			// The base throws; only subclasses that can query the provider support deriving
			// parameters.
			throw new NotImplementedException("Not implemented.");
		}

		/// <summary>
		/// Obtains parameters information from data provider. Current parameters are cleared.
		/// </summary>
		public void DeriveParameters()
		{
			// Existing parameters are cleared before the subclass derives new ones, even when
			// deriving then throws.
			m_DbCommand.Parameters.Clear();
			DoDeriveParameters();
		}

		/// <summary>
		/// Returns parameters count.
		/// </summary>
		public int ParameterCount
		{
			get
			{
				return m_DbCommand.Parameters.Count;
			}
		}

		/// <summary>
		/// Returns parameter proxy.
		/// </summary>
		/// <param name="Index">The parameter's index.</param>
		/// <returns>IParameterProxy object.</returns>
		public IDbDataParameterProxy getParameterProxy(int Index)
		{
			// The index is not checked here; an out-of-range value throws from the provider's
			// collection.
			return CreateParameterProxyObject((IDbDataParameter) m_DbCommand.Parameters[Index]);
		}

		protected IDbCommand m_DbCommand = null;
	}
}
