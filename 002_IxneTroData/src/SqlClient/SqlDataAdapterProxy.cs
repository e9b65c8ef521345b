/*
 * Creates the SqlDataAdapter behind the shared adapter proxy and connects it to the caller's sink.
 * Setting EventHandler subscribes FillError and the SqlClient RowUpdating and RowUpdated events.
 * Their handlers pass the args to the shared base methods, which flatten them for COM.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.SqlClient;
using System.Data.Common;


namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// Summary description for SqlDataAdapterProxy.
	/// </summary>
	[Guid("6138DE21-7B1A-445C-B35D-B7F11BF6021F")]
    public class SqlDataAdapterProxy : DbDataAdapterProxy
	{
		public SqlDataAdapterProxy() : base()
		{
            m_DbDataAdapter = new SqlDataAdapter();
		}

		public override IDbDataAdapterEvents EventHandler 
		{
			get
			{
				return m_EventHandler;
			}
			set
			{
				// A repeated assignment returns early. Otherwise the three old subscriptions are
				// removed first, and the cached delegates are re-added only for a non-null sink,
				// so null leaves the adapter unsubscribed.
				if ( m_EventHandler == value ) return;
				if ( m_EventHandler != null )
				{
					if ( m_OnFillError != null ) m_DbDataAdapter.FillError -= m_OnFillError;
					if ( m_OnRowUpdating != null ) ((SqlDataAdapter)m_DbDataAdapter).RowUpdating -= (SqlRowUpdatingEventHandler)m_OnRowUpdating;
					if ( m_OnRowUpdated != null ) ((SqlDataAdapter)m_DbDataAdapter).RowUpdated -= (SqlRowUpdatedEventHandler)m_OnRowUpdated;
				}

				m_EventHandler = value;

				if ( m_EventHandler != null )
				{
					if ( m_OnFillError == null ) m_OnFillError = new FillErrorEventHandler(DoFillError);
					m_DbDataAdapter.FillError += m_OnFillError;
					if ( m_OnRowUpdating == null ) m_OnRowUpdating = new SqlRowUpdatingEventHandler(DoSqlRowUpdating);
					((SqlDataAdapter)m_DbDataAdapter).RowUpdating += (SqlRowUpdatingEventHandler)m_OnRowUpdating;
					if ( m_OnRowUpdated == null ) m_OnRowUpdated = new SqlRowUpdatedEventHandler(DoSqlRowUpdated);
					((SqlDataAdapter)m_DbDataAdapter).RowUpdated += (SqlRowUpdatedEventHandler)m_OnRowUpdated;
				}
			}
		}

		/// <summary>
		/// SqlRowUpdatingEventArgs derives from RowUpdatingEventArgs, so this only adapts the
		/// delegate signature.
		/// </summary>
		internal void DoSqlRowUpdating(object sender, SqlRowUpdatingEventArgs e)
		{
			DoRowUpdating(sender, e);
		}

		internal void DoSqlRowUpdated(object sender, SqlRowUpdatedEventArgs e)
		{
			DoRowUpdated(sender, e);
		}

    }
}
