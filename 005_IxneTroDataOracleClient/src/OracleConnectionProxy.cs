/*
 * Wraps an OracleConnection and relays its StateChange and InfoMessage events to one
 * IDbConnectionEvents receiver. Setting EventHandler unhooks the earlier subscriptions and hooks
 * new ones. Oracle info messages are cut down to source, code and message before they are passed
 * on. DataSource and ServerVersion are read straight from the connection.
 */
using System.Data.OracleClient;
using System;
using IxneTro.Data;

namespace IxneTro.Data.OracleClient
{
public interface IOracleConnectionProxy
{
  string DataSource { get; }
  string ServerVersion { get; }
}

public class OracleConnectionProxy : DbConnectionProxy, IOracleConnectionProxy
{
  public OracleConnectionProxy()
  {
    m_DbConnection = new OracleConnection();
  }

  public override IDbConnectionEvents EventHandler
  {
    set
    {
      // Assigning the same receiver again returns here, so the delegates are never added twice.
      if (m_EventHandler == value) return;

      //Disassociate the old event handler
      if (m_EventHandler != null)
      {
        if (m_OnStateChange != null)
          ((OracleConnection)m_DbConnection).StateChange -= (System.Data.StateChangeEventHandler)m_OnStateChange;
        if (m_OnInfoMessage != null)
          ((OracleConnection)m_DbConnection).InfoMessage -= (OracleInfoMessageEventHandler)m_OnInfoMessage;
      }

      m_EventHandler = value;

      //Associate the new event handler
      if (m_EventHandler != null)
      {
        // The delegates are created once and kept, so a later -= removes the same instance that +=
        // added.
        if (m_OnStateChange == null)
          m_OnStateChange = new System.Data.StateChangeEventHandler(base.DoStateChange);
        ((OracleConnection)m_DbConnection).StateChange += (System.Data.StateChangeEventHandler)m_OnStateChange;
        if (m_OnInfoMessage == null)
          m_OnInfoMessage = new OracleInfoMessageEventHandler(DoInfoMessage);
        ((OracleConnection)m_DbConnection).InfoMessage += (OracleInfoMessageEventHandler)m_OnInfoMessage;
      }
    }
    get
    {
      return m_EventHandler;
    }
  }

  public string DataSource
  {
    get { return ((OracleConnection)m_DbConnection).DataSource; }
  }

  public string ServerVersion
  {
    get { return ((OracleConnection)m_DbConnection).ServerVersion; }
  }

  private void DoInfoMessage(object sender, OracleInfoMessageEventArgs e)
  {
    // The fourth argument is always null for Oracle messages.
    if (m_EventHandler != null)
      m_EventHandler.InfoMessage(e.Source, e.Code, e.Message, null);
  }
}

} // END IxneTro.Data.OracleClient namespace
