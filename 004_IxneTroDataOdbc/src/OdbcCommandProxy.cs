/*
 * Adapts an OdbcCommand to the DbCommandProxy base by storing it in the shared m_DbCommand field.
 * The command is either new or passed in, as the command builder proxy does. The class supplies
 * ODBC parameter proxies and parameter derivation.
 */
using System.Data;
using System.Data.Odbc;
using IxneTro.Data;

namespace IxneTro.Data.Odbc
{
	public interface IOdbcCommandProxy
	{
		void ResetCommandTimeout();
	}

	public class OdbcCommandProxy : DbCommandProxy, IOdbcCommandProxy
	{
		public OdbcCommandProxy() : base()
		{
			m_DbCommand = new OdbcCommand();
		}

		public OdbcCommandProxy(OdbcCommand command) : base()
		{
			m_DbCommand = command;
		}

		public override IDbDataParameterProxy CreateParameterProxyObject(System.Data.IDbDataParameter Parameter)
		{
			return new OdbcDataParameterProxy(Parameter);
		}

		public override void DoDeriveParameters()
		{
			// DeriveParameters asks the data source for the stored procedure's parameters and
			// fills the command's Parameters collection.
			OdbcCommandBuilder.DeriveParameters((OdbcCommand)m_DbCommand);
		}

		public void ResetCommandTimeout()
		{
			((OdbcCommand)m_DbCommand).ResetCommandTimeout();
		}
	}
}
