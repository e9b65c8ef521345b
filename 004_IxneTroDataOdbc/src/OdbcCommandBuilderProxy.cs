/*
 * Wraps an OdbcCommandBuilder in the DbCommandBuilderProxy base and passes the adapter, quote
 * characters and schema refresh straight to it. The builder is created in the constructor, so
 * every member can use it. DataAdapter must hold an OdbcDataAdapter before the command getters are
 * read, because OdbcCommandBuilder builds INSERT, UPDATE and DELETE from that adapter's
 * SelectCommand. Each command getter calls the builder on every read and wraps the result in an
 * OdbcCommandProxy. The text getters return that command's CommandText, or an empty string when no
 * command comes back.
 */
using System;
using System.Data.Odbc;
using IxneTro.Data;

namespace IxneTro.Data.Odbc
{
	public class OdbcCommandBuilderProxy: DbCommandBuilderProxy
	{
		private OdbcCommandBuilder m_CommandBuilder = null;

		public OdbcCommandBuilderProxy() : base()
		{
			m_CommandBuilder = null;
			m_CommandBuilder = new OdbcCommandBuilder();
		}

		public override Object DataAdapter
		{
			set
			{
				// The cast throws InvalidCastException for any adapter that is not an
				// OdbcDataAdapter, while a null value passes through and detaches the builder.
				m_CommandBuilder.DataAdapter = (OdbcDataAdapter)value;
			}
			get
			{
				return m_CommandBuilder.DataAdapter;
			}
		}
		
		public override String QuotePrefix 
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

		public override String QuoteSuffix 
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
				OdbcCommand cmd = m_CommandBuilder.GetUpdateCommand();
				if(cmd == null)
					return null;
				return new OdbcCommandProxy(cmd);
			}
		}

		public override IDbCommandProxy InsertCommand
		{
			get
			{
				OdbcCommand cmd = m_CommandBuilder.GetInsertCommand();
				if(cmd == null)
					return null;
				return new OdbcCommandProxy(cmd);
			}
		}

		public override IDbCommandProxy DeleteCommand
		{
			get
			{
				OdbcCommand cmd = m_CommandBuilder.GetDeleteCommand();
				if(cmd == null)
					return null;
				return new OdbcCommandProxy(cmd);
			}
		}

		public override String UpdateCommandText
		{
			get
			{
				OdbcCommand updateCommand = m_CommandBuilder.GetUpdateCommand();
				if(updateCommand == null)
					return "";
				return updateCommand.CommandText;
			}
		}

		public override String InsertCommandText
		{
			get
			{
				OdbcCommand insertCommand = m_CommandBuilder.GetInsertCommand();
				if(insertCommand == null)
					return "";		
				return insertCommand.CommandText;
			}
		}

		public override String DeleteCommandText
		{
			get
			{
				OdbcCommand deleteCommand = m_CommandBuilder.GetDeleteCommand();
				if(deleteCommand == null)
					return "";
				return deleteCommand.CommandText;
			}
		}
	}
}
