/*
 * Adapts FbCommandBuilder to the DbCommandBuilderProxy contract. A caller hands it an
 * FbDataAdapter, and each command getter asks the builder to generate the matching statement and
 * wraps it in a new FirebirdCommandProxy. Quote characters and the adapter pass straight through
 * to the wrapped builder. RefreshSchema drops what the builder has cached, so later getters
 * generate again from the adapter's current select command.
 */
using System;
using System.Data.Common;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;

namespace IxneTro.Data.Firebird
{
	[
	Guid("61634E07-2516-4F5B-B1D1-09D9B0AB6E4E")
	]
	public class FirebirdCommandBuilderProxy : DbCommandBuilderProxy
	{
		FbCommandBuilder m_CommandBuilder = null;
		public FirebirdCommandBuilderProxy() : base()
		{
			m_CommandBuilder = new FbCommandBuilder();
		}

		public override object DataAdapter
		{
			get 
			{
				return m_CommandBuilder.DataAdapter;
			}
			set 
			{
				// The value must be an FbDataAdapter; any other type throws InvalidCastException
				// here, before the builder sees it.
				m_CommandBuilder.DataAdapter = (FirebirdSql.Data.FirebirdClient.FbDataAdapter)value;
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
		
		public override IxneTro.Data.IDbCommandProxy UpdateCommand
		{
			get 
			{
				// Each read calls the builder again and returns a fresh proxy, so two reads give
				// two distinct wrapper objects; a null command gives null rather than an empty
				// proxy.
				FbCommand cmd = m_CommandBuilder.GetUpdateCommand();
				if (cmd != null)
					return new FirebirdCommandProxy(cmd);
				return null;
			}
		}
		public override IxneTro.Data.IDbCommandProxy InsertCommand
		{
			get 
			{
				FbCommand cmd = m_CommandBuilder.GetInsertCommand();
				if (cmd != null)
					return new FirebirdCommandProxy(cmd);
				return null;
			}
		}
		
		public override IxneTro.Data.IDbCommandProxy DeleteCommand
		{
			get 
			{
				FbCommand cmd = m_CommandBuilder.GetDeleteCommand();
				if (cmd != null)
					return new FirebirdCommandProxy(cmd);
				return null;
			}
		}
		
		public override String UpdateCommandText
		{
			get 
			{
				// The text getters return an empty string instead of null when no command is
				// produced, so callers can use the text without a null check.
				FbCommand cmd = m_CommandBuilder.GetUpdateCommand();
				if (cmd != null)
					return cmd.CommandText;
				return "";
			}
		}
		
		public override String InsertCommandText
		{
			get 
			{
				FbCommand cmd = m_CommandBuilder.GetInsertCommand();
				if (cmd != null)
					return cmd.CommandText;
				return "";
			}
		}
		
		public override String DeleteCommandText
		{
			get 
			{
				FbCommand cmd = m_CommandBuilder.GetDeleteCommand();
				if (cmd != null)
					return cmd.CommandText;
				return "";
			}
		}

		/// <summary>
		/// Column name the builder may use for concurrency checks; the provider has no such setting
		/// any more, so both accessors throw NotSupportedException.
		/// </summary>
		public String TimestampColumnName
		{
			get 
			{
				throw new NotSupportedException();
			}
			set
			{
				throw new NotSupportedException();
			}
		}
	}
}
