/*
 * Creates the OleDbDataAdapter behind the shared adapter proxy and wires its events. Setting
 * EventHandler subscribes FillError plus the OleDb RowUpdating and RowUpdated events, whose
 * handlers pass the typed args to the shared base methods. It also fills a DataSet from an ADO
 * Recordset object.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.OleDb;
using System.Data.Common;


namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// COM class proxy for System.Data.OleDb.OleDbDataAdapter.
	/// </summary>
	[Guid("BD2AB065-8D14-4CC1-9B46-9907C01C9E50")]
	public class OleDbDataAdapterProxy : DbDataAdapterProxy, IOleDbDataAdapterProxy
	{
		/// <summary>
		/// Initialize a new instance of OleDbDataAdapterProxy class.
		/// </summary>
		public OleDbDataAdapterProxy() : base()
		{
            m_DbDataAdapter = new OleDbDataAdapter();
		}

		/// <summary>
		/// Uses the OleDbDataAdapter overload that reads an ADO Recordset or Record object into the
		/// named table of the DataSet.
		/// </summary>
		public void FillFromRecordset(object DataSet, object Recordset, string TableName)
		{
			((OleDbDataAdapter)m_DbDataAdapter).Fill((System.Data.DataSet)DataSet, Recordset, TableName);
		}

		public override IDbDataAdapterEvents EventHandler 
		{
			get
			{
				return m_EventHandler;
			}
			set
			{
				// Same-sink assignments return early. Otherwise all three subscriptions are
				// removed, then re-added with the cached delegates when the new sink is non-null.
				if ( m_EventHandler == value ) return;
				if ( m_EventHandler != null )
				{
					if ( m_OnFillError != null ) m_DbDataAdapter.FillError -= m_OnFillError;
					if ( m_OnRowUpdating != null ) ((OleDbDataAdapter)m_DbDataAdapter).RowUpdating -= (OleDbRowUpdatingEventHandler)m_OnRowUpdating;
					if ( m_OnRowUpdated != null ) ((OleDbDataAdapter)m_DbDataAdapter).RowUpdated -= (OleDbRowUpdatedEventHandler)m_OnRowUpdated;
				}

				m_EventHandler = value;

				if ( m_EventHandler != null )
				{
					if ( m_OnFillError == null ) m_OnFillError = new FillErrorEventHandler(DoFillError);
					m_DbDataAdapter.FillError += m_OnFillError;
					if ( m_OnRowUpdating == null ) m_OnRowUpdating = new OleDbRowUpdatingEventHandler(DoOleDbRowUpdating);
					((OleDbDataAdapter)m_DbDataAdapter).RowUpdating += (OleDbRowUpdatingEventHandler)m_OnRowUpdating;
					if ( m_OnRowUpdated == null ) m_OnRowUpdated = new OleDbRowUpdatedEventHandler(DoOleDbRowUpdated);
					((OleDbDataAdapter)m_DbDataAdapter).RowUpdated += (OleDbRowUpdatedEventHandler)m_OnRowUpdated;
				}
			}
		}

		/// <summary>
		/// OleDbRowUpdatingEventArgs derives from RowUpdatingEventArgs, so the shared base method
		/// takes it unchanged; this only adapts the delegate signature.
		/// </summary>
		internal void DoOleDbRowUpdating(object sender, OleDbRowUpdatingEventArgs e)
		{
			DoRowUpdating(sender, e);
		}

		internal void DoOleDbRowUpdated(object sender, OleDbRowUpdatedEventArgs e)
		{
			DoRowUpdated(sender, e);
		}

	}
}
