/*
 * Supplies the SqlClient pieces of the shared command proxy: a SqlCommand to wrap,
 * SqlDataParameterProxy objects for its parameters, and parameter derivation through
 * SqlCommandBuilder.
 */
using System;
using System.Runtime.InteropServices;

using IxneTro.Data;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;

namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// Summary description for SqlCommandProxy.
	/// </summary>
	[Guid("FA8B8BB9-B388-48DD-9F60-8A8752CFA4BD")]
	public class SqlCommandProxy : DbCommandProxy, ISqlCommandProxy
	{
		public SqlCommandProxy()
		{
			m_DbCommand = new System.Data.SqlClient.SqlCommand();
		}

		public SqlCommandProxy(System.Data.SqlClient.SqlCommand command)
		{
			// Wraps an existing command rather than creating one.
			m_DbCommand = command;
		}

		public override IDbDataParameterProxy CreateParameterProxyObject(System.Data.IDbDataParameter Parameter)
		{
			return new SqlDataParameterProxy(Parameter);
		}

		public override void DoDeriveParameters()
		{
			// Populates Parameters from the server's stored procedure definition, so the command
			// has to be set up for a stored procedure on an open connection first.
			SqlCommandBuilder.DeriveParameters((SqlCommand)m_DbCommand);
		}

		public void ResetCommandTimeout()
		{
			((SqlCommand)m_DbCommand).ResetCommandTimeout();
		}
	}
}
