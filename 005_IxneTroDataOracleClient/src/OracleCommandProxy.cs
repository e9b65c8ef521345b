/*
 * Adapts an OracleCommand to DbCommandProxy: the wrapped command is either created here or
 * supplied by the caller, and parameters are wrapped as OracleDataParameterProxy.
 */
using System.Data.OracleClient;

namespace IxneTro.Data.OracleClient
{
public class OracleCommandProxy : DbCommandProxy
{
  public OracleCommandProxy()
  {
    m_DbCommand = new OracleCommand();
  }

  public OracleCommandProxy(OracleCommand command)
  {
    m_DbCommand = command;
  }

  public override IDbDataParameterProxy CreateParameterProxyObject(System.Data.IDbDataParameter Parameter)
  {
    return new OracleDataParameterProxy(Parameter);
  }

  public override void DoDeriveParameters()
  {
    // No check is made before the cast, so it throws unless the wrapped command is an
    // OracleCommand.
    OracleCommandBuilder.DeriveParameters((OracleCommand)(m_DbCommand));
  }
}

} // END IxneTro.Data.OracleClient namespace
