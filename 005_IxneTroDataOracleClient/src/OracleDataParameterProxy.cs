/*
 * Exposes Oracle-only parameter settings on a wrapped OracleParameter, with the OracleType enum
 * carried as a plain int so callers need no Oracle types.
 */
using System.Data.OracleClient;

namespace IxneTro.Data.OracleClient
{
public interface IOracleDataParameterProxy
{
  int OracleType { get; set; }
  bool IsNullable { get; set; }
  int Offset { get; set; }
}

public class OracleDataParameterProxy : DbDataParameterProxy, IOracleDataParameterProxy
{
  public OracleDataParameterProxy(object Parameter) : base(Parameter) {}

  public int OracleType
  { 
    get { return (int)((OracleParameter)m_param).OracleType; }
    // Nothing here checks the number; any int is cast straight to the enum.
    set { ((OracleParameter)m_param).OracleType = (OracleType)value; }
  }

  public bool IsNullable
  {
    get { return m_param.IsNullable; }
    set { ((OracleParameter)m_param).IsNullable = value; }
  }

  public int Offset
  {
    get { return ((OracleParameter)m_param).Offset; }
    set { ((OracleParameter)m_param).Offset = value; }
  }
}

} // END IxneTro.Data.OracleClient namespace
