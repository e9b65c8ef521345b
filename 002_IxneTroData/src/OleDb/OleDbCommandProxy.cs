/*
 * Supplies the OleDb pieces of the shared command proxy: the OleDbCommand it wraps, OleDb-typed
 * parameter proxies, and parameter derivation.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Runtime.InteropServices;


namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Summary description for OleDbCommandProxy.
	/// </summary>
	[Guid("860E48BF-994B-4985-9260-8EBF1C879E00")]
	public class OleDbCommandProxy : DbCommandProxy, IOleDbCommandProxy
	{
		public OleDbCommandProxy()
		{
			m_DbCommand = new System.Data.OleDb.OleDbCommand();
		}

		public OleDbCommandProxy(System.Data.OleDb.OleDbCommand command)
		{
			// Wraps an existing command, as the command builder proxy does for the commands it
			// generates.
			m_DbCommand = command;
		}

		public override IDbDataParameterProxy CreateParameterProxyObject(System.Data.IDbDataParameter Parameter)
		{
			return new OleDbDataParameterProxy(Parameter);
		}

		public override void DoDeriveParameters()
		{
			// Fills the command's Parameters from the provider's stored procedure description; the
			// cast assumes m_DbCommand is an OleDbCommand.
			OleDbCommandBuilder.DeriveParameters((OleDbCommand)m_DbCommand);
		}

		public void ResetCommandTimeout()
		{
			((OleDbCommand)m_DbCommand).ResetCommandTimeout();
		}
	}
}
