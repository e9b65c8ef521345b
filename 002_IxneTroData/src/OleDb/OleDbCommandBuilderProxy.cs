/*
 * Exposes an OleDbCommandBuilder to COM. The caller supplies an OleDbDataAdapter, and the builder
 * derives update, insert and delete commands from that adapter's select command. Generated
 * commands come back either wrapped in new OleDbCommandProxy objects or as their SQL text.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Summary description for OleDbCommandBuilderProxy.
	/// </summary>
	[Guid("6655D065-9E1B-48A9-8AE6-9945731B92D3")]
	public class OleDbCommandBuilderProxy : DbCommandBuilderProxy
	{
		private OleDbCommandBuilder m_CommandBuilder = null;

		/// <summary>
		/// Create a new instance of the OleDbCommandBuilderProxy class.
		/// </summary>
		public OleDbCommandBuilderProxy() : base()
		{
            // The builder starts without an adapter, so DataAdapter has to be set before any
            // generated command is requested.
            m_CommandBuilder = new OleDbCommandBuilder();
		}

		public override object DataAdapter
		{
			get
			{
				return m_CommandBuilder.DataAdapter;
			}
			set
			{
				// Expects the raw OleDbDataAdapter, such as the one a DbDataAdapterProxy returns
				// from its DbDataAdapter property; passing the proxy itself throws
				// InvalidCastException.
				m_CommandBuilder.DataAdapter = (OleDbDataAdapter)value;
			}
		}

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

		public override void RefreshSchema()
		{
			m_CommandBuilder.RefreshSchema();
		}

		public override IDbCommandProxy UpdateCommand
		{
			get
			{
                // Each read asks the builder again and wraps the result in a fresh proxy; a null
                // command yields null to COM rather than a proxy around nothing.
                OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetUpdateCommand();
                if ( cmd == null ) return null;
                return new OleDbCommandProxy(cmd);
			}
		}

		public override IDbCommandProxy InsertCommand
		{
			get
			{
                OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetInsertCommand();
                if ( cmd == null ) return null;
                return new OleDbCommandProxy(cmd);
			}
		}

		public override IDbCommandProxy DeleteCommand
		{
			get
			{
                OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetDeleteCommand();
                if ( cmd == null ) return null;
                return new OleDbCommandProxy(cmd);
			}
		}

		public override string UpdateCommandText
		{
			get
			{
                OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetUpdateCommand();
                // The text variants return an empty string where the command proxies return null,
                // so a COM caller always gets a string.
                if ( cmd == null ) return "";
                return cmd.CommandText;
			}
		}

		public override string InsertCommandText
		{
			get
			{
				OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetInsertCommand();
				if ( cmd == null ) return "";
				return cmd.CommandText;
			}
		}

		public override string DeleteCommandText
		{
			get
			{
                OleDbCommand cmd = (OleDbCommand)m_CommandBuilder.GetDeleteCommand();
                if ( cmd == null ) return "";
                return cmd.CommandText;
			}
		}
	}
}
