/*
 * Wraps an OdbcDataAdapter in the DbDataAdapterProxy base and connects its events to an
 * IDbDataAdapterEvents target. Setting EventHandler unsubscribes the FillError, RowUpdating and
 * RowUpdated delegates, stores the new target, and subscribes them again if it is non-null.
 * Setting an equal value returns early, so nothing is subscribed twice. The delegates are created
 * on first use and kept, so a later -= removes the same instances. DoOdbcRowUpdating and
 * DoOdbcRowUpdated pass the ODBC-typed row events on to the base class's shared handlers.
 */
using System;
using System.Data;
using System.Data.Odbc;
using IxneTro.Data;

namespace IxneTro.Data.Odbc
{
	public class OdbcDataAdapterProxy : DbDataAdapterProxy
	{
		public OdbcDataAdapterProxy() : base()
		{
			m_DbDataAdapter = new OdbcDataAdapter();
		}

		public override IxneTro.Data.IDbDataAdapterEvents EventHandler
		{
			set
			{
				if(this.m_EventHandler == value)
					return;
				
				if(this.m_EventHandler != null)
				{
					if(this.m_OnFillError != null)
						m_DbDataAdapter.FillError -= this.m_OnFillError;
					if(this.m_OnRowUpdating != null)
						((OdbcDataAdapter)m_DbDataAdapter).RowUpdating -= (OdbcRowUpdatingEventHandler)this.m_OnRowUpdating;
					if(this.m_OnRowUpdated != null)
						((OdbcDataAdapter)m_DbDataAdapter).RowUpdated -= (OdbcRowUpdatedEventHandler)this.m_OnRowUpdated;
				}

				this.m_EventHandler = value;

				if(this.m_EventHandler != null)
				{
					if(this.m_OnFillError == null)
						this.m_OnFillError = new System.Data.FillErrorEventHandler(DoFillError);
					m_DbDataAdapter.FillError += this.m_OnFillError;
					
					if(this.m_OnRowUpdating == null)
						this.m_OnRowUpdating = new OdbcRowUpdatingEventHandler(DoOdbcRowUpdating);
					((OdbcDataAdapter)m_DbDataAdapter).RowUpdating += (OdbcRowUpdatingEventHandler)this.m_OnRowUpdating;
					
					if(this.m_OnRowUpdated == null)
						this.m_OnRowUpdated = new OdbcRowUpdatedEventHandler(DoOdbcRowUpdated);
					((OdbcDataAdapter)m_DbDataAdapter).RowUpdated += (OdbcRowUpdatedEventHandler)this.m_OnRowUpdated;
				}
			}
			get
			{
				return this.m_EventHandler;
			}
		}

		internal void DoOdbcRowUpdating(Object sender, OdbcRowUpdatingEventArgs e)
		{
			DoRowUpdating(sender, e);
		}

		internal void DoOdbcRowUpdated(Object sender, OdbcRowUpdatedEventArgs e)
		{
			DoRowUpdated(sender, e);
		}
	}
}
