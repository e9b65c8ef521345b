/*
 * Wraps an FbDataAdapter and routes its fill errors and row update events to an
 * IDbDataAdapterEvents handler through the base class's DoFillError, DoRowUpdating and
 * DoRowUpdated. The EventHandler setter keeps one subscription per event while a handler is set
 * and none while it is null.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;

namespace IxneTro.Data.Firebird
{
	[
	Guid("B434368A-D634-4CDD-B7C7-A58F1254D103")
	]
	public class FirebirdDataAdapterProxy : DbDataAdapterProxy
	{
		public FirebirdDataAdapterProxy() { m_DbDataAdapter = new FbDataAdapter(); }

		public override IDbDataAdapterEvents EventHandler
		{
			get 
			{
				return m_EventHandler;
			}
			set 
			{
				if (m_EventHandler == value)
					return;

				if (m_EventHandler != null)
				{
					if (m_OnFillError != null)
						m_DbDataAdapter.FillError -= m_OnFillError;

					// RowUpdating and RowUpdated are declared on FbDataAdapter with Firebird
					// argument types, so both the adapter and the stored delegate are cast;
					// FillError comes from the base adapter and needs no cast.
					if (m_OnRowUpdating != null)
						((FirebirdSql.Data.FirebirdClient.FbDataAdapter)m_DbDataAdapter).RowUpdating -= (EventHandler<FbRowUpdatingEventArgs>)m_OnRowUpdating;
					
					if (m_OnRowUpdated != null)
						((FirebirdSql.Data.FirebirdClient.FbDataAdapter)m_DbDataAdapter).RowUpdated -= (EventHandler<FbRowUpdatedEventArgs>)m_OnRowUpdated;
				}

				m_EventHandler = value;
				if (m_EventHandler != null)
				{
					if (m_OnFillError == null)
						m_OnFillError = new FillErrorEventHandler(this.DoFillError);
					m_DbDataAdapter.FillError += m_OnFillError;

					if(m_OnRowUpdating == null)
						m_OnRowUpdating = new EventHandler<FbRowUpdatingEventArgs>(this.DoFirebirdRowUpdating);
					((FirebirdSql.Data.FirebirdClient.FbDataAdapter)m_DbDataAdapter).RowUpdating += (EventHandler<FbRowUpdatingEventArgs>)m_OnRowUpdating;
					
					if (m_OnRowUpdated == null)
						m_OnRowUpdated = new EventHandler<FbRowUpdatedEventArgs>(this.DoFirebirdRowUpdated);
					((FirebirdSql.Data.FirebirdClient.FbDataAdapter)m_DbDataAdapter).RowUpdated += (EventHandler<FbRowUpdatedEventArgs>)m_OnRowUpdated;
				}
			}
		}

		/// <summary>
		/// Adapts the Firebird-typed event signature to the base class handler.
		/// </summary>
		internal void DoFirebirdRowUpdating(object sender, FbRowUpdatingEventArgs e)
		{
			base.DoRowUpdating(sender, e);
		}

		internal void DoFirebirdRowUpdated(object sender, FbRowUpdatedEventArgs e)
		{
			base.DoRowUpdated(sender, e);
		}
	}
}
