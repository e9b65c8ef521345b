using System;
using System.Runtime.InteropServices;
using System.Data.SqlClient;
using System.Data.Common;

namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// This object represents the .NET SqlCommandBuilder wrapped by a COM object.
	/// </summary>
	[Guid("12FEFB94-2EB5-4231-B0F2-695A6BF0E366")]
	public class SqlCommandBuilderProxy : DbCommandBuilderProxy
	{	
		/// <summary>
		/// The wrapped builder is created once per proxy and lives as long as the proxy; every
		/// property below reads or writes it directly.
		/// </summary>
		private SqlCommandBuilder m_CommandBuilder = null;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public SqlCommandBuilderProxy() : base()
		{
			m_CommandBuilder = new SqlCommandBuilder();
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.DataAdapter property.
		/// </summary>
		public override object DataAdapter
		{
			get
			{
				return m_CommandBuilder.DataAdapter;
			}

			set
			{
				// The cast makes the setter accept only a SqlDataAdapter; any other adapter type
				// fails here with an InvalidCastException instead of reaching the builder.
				m_CommandBuilder.DataAdapter = (SqlDataAdapter)value;
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.QuotePrefix property.
		/// </summary>
		public override string QuotePrefix
		{
			get
			{
				return m_CommandBuilder.QuotePrefix;
			}

			set
			{
				m_CommandBuilder.QuotePrefix = value;
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.QuoteSuffix property.
		/// </summary>
		public override string QuoteSuffix
		{
			get
			{
				return m_CommandBuilder.QuoteSuffix;
			}

			set
			{
				m_CommandBuilder.QuoteSuffix = value;
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.RefreshSchema() method.
		/// </summary>
		public override void RefreshSchema()
		{
			m_CommandBuilder.RefreshSchema();
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetUpdateCommand() method.
		/// </summary>
		public override IDbCommandProxy UpdateCommand
		{
			get
			{
				// Each read asks the builder for a fresh command and wraps it in a new proxy, so
				// two reads can return two distinct COM objects.
				SqlCommand cmd = m_CommandBuilder.GetUpdateCommand();
				
				// A null command comes back to COM as a null interface rather than a proxy around
				// null.
				if (cmd == null)
					return null;
				else
					return new SqlCommandProxy(cmd);
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetInsertCommand() method.
		/// </summary>
		public override IDbCommandProxy InsertCommand
		{
			get
			{
				SqlCommand cmd = m_CommandBuilder.GetInsertCommand();

				if (cmd == null)
					return null;
				else
					return new SqlCommandProxy(cmd);
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetDeleteCommand() method.
		/// </summary>
		public override IDbCommandProxy DeleteCommand
		{
			get
			{
				SqlCommand cmd = m_CommandBuilder.GetDeleteCommand();
				
				if (cmd == null)
					return null;
				else
					return new SqlCommandProxy(cmd);
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetUpdateCommand().CommandText property.
		/// </summary>
		public override string UpdateCommandText
		{
			get
			{
				// A missing command is reported as an empty string, so COM callers never receive a
				// null text.
				SqlCommand cmd = m_CommandBuilder.GetUpdateCommand();
				
				if (cmd == null)
					return "";
				else
					return cmd.CommandText;
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetInsertCommand().CommandText property.
		/// </summary>
		public override string InsertCommandText
		{
			get
			{
				SqlCommand cmd = m_CommandBuilder.GetInsertCommand();

				if (cmd == null)
					return "";
				else
					return cmd.CommandText;
			}
		}

		/// <summary>
		/// Represents .NET DbCommandBuilder.GetDeleteCommand().CommandText property.
		/// </summary>
		public override string DeleteCommandText
		{
			get
			{
				SqlCommand cmd = m_CommandBuilder.GetDeleteCommand();
				
				if (cmd == null)
					return "";
				else
					return cmd.CommandText;
			}
		}
	}
}
