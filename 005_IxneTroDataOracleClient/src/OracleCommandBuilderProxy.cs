/*
 * Wraps an OracleCommandBuilder behind the DbCommandBuilderProxy surface, so callers pass and
 * receive plain objects and IDbCommandProxy values instead of Oracle types. Property reads and
 * writes go straight through to the single builder created in the constructor. The builder's
 * update, insert and delete commands are either wrapped in new OracleCommandProxy objects or
 * returned as their SQL text.
 */
using System.Data.OracleClient;

namespace IxneTro.Data.OracleClient
{
public class OracleCommandBuilderProxy : DbCommandBuilderProxy
{
  private OracleCommandBuilder m_CommandBuilder = null;

  public OracleCommandBuilderProxy()
  {
    m_CommandBuilder = null;
    m_CommandBuilder = new OracleCommandBuilder();
  }

  public override object DataAdapter
  {
    get { return m_CommandBuilder.DataAdapter; }
    // The cast throws InvalidCastException for any adapter other than an OracleDataAdapter, while
    // null passes through unchanged.
    set { m_CommandBuilder.DataAdapter = (OracleDataAdapter)value; }
  }

  public override string QuotePrefix
  {
    get { return m_CommandBuilder.QuotePrefix; }
    set { m_CommandBuilder.QuotePrefix = value; }
  }

  public override string QuoteSuffix
  {
    get { return m_CommandBuilder.QuoteSuffix; }
    set { m_CommandBuilder.QuoteSuffix = value; }
  }

  public override void RefreshSchema()
  {
    m_CommandBuilder.RefreshSchema();
  }

  public override IDbCommandProxy UpdateCommand
  {
    get
    {
      // Each read asks the builder again, so every call returns a new proxy object around whatever
      // command the builder gives back.
      OracleCommand cmd = m_CommandBuilder.GetUpdateCommand();
      if (cmd == null)
        return null;
      else
        return new OracleCommandProxy(cmd);
    }
  }

  public override IDbCommandProxy InsertCommand
  {
    get
    {
      OracleCommand cmd = m_CommandBuilder.GetInsertCommand();
      if (cmd == null)
        return null;
      else
        return new OracleCommandProxy(cmd);
    }
  }

  public override IDbCommandProxy DeleteCommand
  {
    get
    {
      OracleCommand cmd = m_CommandBuilder.GetDeleteCommand();
      if (cmd == null)
        return null;
      else
        return new OracleCommandProxy(cmd);
    }
  }

  public override string UpdateCommandText
  {
    get
    {
      // Returns an empty string rather than null when the builder gives no command, so callers can
      // use the text without a null check.
      OracleCommand cmd = m_CommandBuilder.GetUpdateCommand();
      if (cmd == null)
        return "";
      else
        return cmd.CommandText;
    }
  }

  public override string InsertCommandText
  {
    get
    {
      OracleCommand cmd = m_CommandBuilder.GetInsertCommand();
      if (cmd == null)
        return "";
      else
        return cmd.CommandText;
    }
  }

  public override string DeleteCommandText
  {
    get
    {
      OracleCommand cmd = m_CommandBuilder.GetDeleteCommand();
      if (cmd == null)
        return "";
      else
        return cmd.CommandText;
    }
  }
}

} // END IxneTro.Data.OracleClient namespace
