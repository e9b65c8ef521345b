/*
 * Wraps an OracleDataAdapter and relays its FillError, RowUpdating and RowUpdated events to one
 * IDbDataAdapterEvents receiver. Setting EventHandler first detaches the delegates attached for
 * the old receiver, then attaches cached delegates for the new one. Setting it to null leaves
 * nothing attached. The Oracle-specific row events pass through small methods into the base class
 * handlers.
 */
using System.Data.OracleClient;
using System;
using IxneTro.Data;

namespace IxneTro.Data.OracleClient
{
public class OracleDataAdapterProxy : DbDataAdapterProxy
{
  public OracleDataAdapterProxy()
  {
    m_DbDataAdapter = new OracleDataAdapter();
  }

  public override IDbDataAdapterEvents EventHandler
  {
    set
    {
      if (m_EventHandler == value) return;

      //Disassociate the old event handler
      if (m_EventHandler != null)
      {
        // FillError is declared on the base adapter type, so it needs no cast, unlike the Oracle
        // row events below.
        if(m_OnFillError != null)
          m_DbDataAdapter.FillError -= (System.Data.FillErrorEventHandler)m_OnFillError;
        if (m_OnRowUpdating != null)
                ((OracleDataAdapter)m_DbDataAdapter).RowUpdating -= (OracleRowUpdatingEventHandler)m_OnRowUpdating;
        if (m_OnRowUpdated != null)
                ((OracleDataAdapter)m_DbDataAdapter).RowUpdated -= (OracleRowUpdatedEventHandler)m_OnRowUpdated;
      }

      m_EventHandler = value;

      //Associate the new event handler
      if (m_EventHandler != null)
      {
        if (m_OnFillError == null)
          m_OnFillError = new System.Data.FillErrorEventHandler(base.DoFillError);
        m_DbDataAdapter.FillError += (System.Data.FillErrorEventHandler)m_OnFillError;

        // Each delegate is created once and reused, so a later removal matches the instance that
        // was added.
        if (m_OnRowUpdating == null)
          m_OnRowUpdating = new OracleRowUpdatingEventHandler(DoOracleRowUpdating);
        ((OracleDataAdapter)m_DbDataAdapter).RowUpdating += (OracleRowUpdatingEventHandler)m_OnRowUpdating;
        if (m_OnRowUpdated == null)
          m_OnRowUpdated = new OracleRowUpdatedEventHandler(DoOracleRowUpdated);
        ((OracleDataAdapter)m_DbDataAdapter).RowUpdated += (OracleRowUpdatedEventHandler)m_OnRowUpdated;
      }
    }
    get
    {
      return m_EventHandler;
    }
  }

  internal void DoOracleRowUpdating(object sender, OracleRowUpdatingEventArgs e)
  {
    // The Oracle event arguments are passed on unchanged to the shared base handling.
    DoRowUpdating(sender, e);
  }

  internal void DoOracleRowUpdated(object sender, OracleRowUpdatedEventArgs e)
  {
    DoRowUpdated(sender, e);
  }
}

} // END IxneTro.Data.OracleClient namespace
