/*
 * Wraps an FbCommand, either newly created or passed in (for example a command generated by the
 * builder proxy), and adds Firebird-only members: parameter derivation, the query plan and
 * Firebird-typed parameter proxies.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;

namespace IxneTro.Data.Firebird
{
	[
	Guid("99E9BADA-BBC3-486E-ADF5-1CFA0475A99F")
	]
	public class FirebirdCommandProxy : DbCommandProxy, IFirebirdCommandProxy
	{
		public FirebirdCommandProxy() { m_DbCommand = new FbCommand(); }
		public FirebirdCommandProxy(FbCommand command) { m_DbCommand = command; }

		public override IDbDataParameterProxy CreateParameterProxyObject(IDbDataParameter Parameter)
		{
			return new FirebirdDataParameterProxy(Parameter);
		}

		public override void DoDeriveParameters()
		{
			// Fills the wrapped command's parameter collection in place, using the static builder
			// method.
			FbCommandBuilder.DeriveParameters((FirebirdSql.Data.FirebirdClient.FbCommand)this.m_DbCommand);
		}

		public String CommandPlan
		{
			get
			{
				return ((FbCommand)m_DbCommand).GetCommandPlan();
			}
		}
	}
}
