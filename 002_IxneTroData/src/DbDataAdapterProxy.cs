/*
 * Exposes a provider data adapter to COM callers through loosely typed members. Commands, tables
 * and data sets arrive as object and enumerations as int, and each is cast back before being
 * passed to the wrapped DbDataAdapter. Derived provider classes create the adapter and override
 * EventHandler, which subscribes DoFillError, DoRowUpdating and DoRowUpdated. Those methods
 * flatten adapter events into calls on the caller's IDbDataAdapterEvents sink. Most members guard
 * against a missing adapter, but the table-mapping members reach it directly, and the finalizer
 * detaches the sink before disposing the adapter.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// COM class proxy for System.Data.DbDataAdapter
	/// </summary>
	[Guid("65B3C1FD-DC7A-430E-AFDB-D694A2B17FED")]
	public abstract class DbDataAdapterProxy : System.MarshalByRefObject, IDbDataAdapterProxy
	{
        /// <summary>
        /// Assigned by the derived constructors; the null checks below cover the case where it has
        /// not been set.
        /// </summary>
        [ComVisible(false)]
        protected System.Data.Common.DbDataAdapter m_DbDataAdapter = null;
		/// <summary>
		/// Caller's event sink; in the derived setters the adapter events are subscribed exactly
		/// while this is non-null.
		/// </summary>
		[ComVisible(false)]
        protected IDbDataAdapterEvents m_EventHandler = null;

		/// <summary>
		/// Cached delegate so the same instance is added and later removed across repeated
		/// EventHandler assignments.
		/// </summary>
		[ComVisible(false)]
        protected System.Data.FillErrorEventHandler m_OnFillError = null;
		/// <summary>
		/// Kept as object because the row-updating delegate type differs by provider; each derived
		/// class casts it back to its own handler type.
		/// </summary>
		[ComVisible(false)]
        protected object m_OnRowUpdating = null;
		/// <summary>
		/// Object for the same reason as m_OnRowUpdating: the row-updated delegate type is
		/// provider-specific.
		/// </summary>
		[ComVisible(false)]
        protected object m_OnRowUpdated = null;

		/// <summary>
		/// Initialize a new instance of DbDataAdapterProxy.cs
		/// </summary>
		protected DbDataAdapterProxy() : base()
		{
		}

		/// <summary>
		/// Each provider overrides this to attach or detach its own adapter events when the sink
		/// changes.
		/// </summary>
		public abstract IDbDataAdapterEvents EventHandler 
		{
			get;
			set;
		}

		/// <summary>
		/// Hands out the raw adapter, for example for assignment to a command builder proxy's
		/// DataAdapter, which expects the provider adapter itself.
		/// </summary>
		public object DbDataAdapter 
		{ 
			get 
			{
				return m_DbDataAdapter;
			}
		}

		/// <summary>
		/// Assigning null runs the derived setter, which unsubscribes the adapter events before the
		/// adapter is disposed.
		/// </summary>
		~DbDataAdapterProxy()
		{
			EventHandler = null;
			if ( m_DbDataAdapter != null ) m_DbDataAdapter.Dispose();
		}

		#region IDbDataAdapterProxy Members

		public object SelectCommand
		{
			get
			{
				if ( m_DbDataAdapter == null ) return null;
				return m_DbDataAdapter.SelectCommand; 
			}
			set
			{
				// The cast through IDbDataAdapter lets a value known only as IDbCommand be
				// assigned. A value that is not an IDbCommand raises InvalidCastException. Unlike
				// the getter, which returns null, a missing adapter here throws.
				if ( m_DbDataAdapter != null ) ((IDbDataAdapter)m_DbDataAdapter).SelectCommand = (IDbCommand)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public object UpdateCommand
		{
			get
			{
				if ( m_DbDataAdapter == null ) return null;
				return m_DbDataAdapter.UpdateCommand; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) ((IDbDataAdapter)m_DbDataAdapter).UpdateCommand = (IDbCommand)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public object InsertCommand
		{
			get
			{
				if ( m_DbDataAdapter == null ) return null;
				return m_DbDataAdapter.InsertCommand; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) ((IDbDataAdapter)m_DbDataAdapter).InsertCommand = (IDbCommand)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public object DeleteCommand
		{
			get
			{
				if ( m_DbDataAdapter == null ) return null;
				return m_DbDataAdapter.DeleteCommand; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) ((IDbDataAdapter)m_DbDataAdapter).DeleteCommand = (IDbCommand)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public int MissingMappingAction
		{
			get
			{
				// Without an adapter the getter reports the fixed value 3 instead of throwing; the
				// setter's int-to-enum cast does no range check of its own, leaving that to the
				// adapter.
				if ( m_DbDataAdapter == null ) return 3;
				return (int)m_DbDataAdapter.MissingMappingAction; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) m_DbDataAdapter.MissingMappingAction = (MissingMappingAction)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public int MissingSchemaAction
		{
			get
			{
				// Same fallback of 3 and unchecked cast as MissingMappingAction.
				if ( m_DbDataAdapter == null ) return 3;
				return (int)m_DbDataAdapter.MissingSchemaAction; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) m_DbDataAdapter.MissingSchemaAction = (MissingSchemaAction)value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public bool AcceptChangesDuringFill
		{
			get
			{
				// Reports false without an adapter, matching the null returned by the command
				// getters.
				if ( m_DbDataAdapter == null ) return false;
				return m_DbDataAdapter.AcceptChangesDuringFill; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) m_DbDataAdapter.AcceptChangesDuringFill = value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public bool ContinueUpdateOnError
		{
			get
			{
				if ( m_DbDataAdapter == null ) return false;
				return m_DbDataAdapter.ContinueUpdateOnError; 
			}
			set
			{
				if ( m_DbDataAdapter != null ) m_DbDataAdapter.ContinueUpdateOnError = value; 
				else throw new Exception("DbDataAdapter is not available.");
			}
		}

		public void FillTable(object Table)
		{
			// Every Fill and FillSchema method throws when no adapter is set and casts the COM
			// argument to DataTable or DataSet, so a wrong type raises InvalidCastException.
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			m_DbDataAdapter.Fill((System.Data.DataTable)Table);
		}

		public void FillDataSet(object DataSet)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			m_DbDataAdapter.Fill((System.Data.DataSet)DataSet);
		}

		public void FillDataSetWithSrcTable(object DataSet, string srcTable)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			m_DbDataAdapter.Fill((System.Data.DataSet)DataSet, srcTable);
		}

		public void FillDataSetPart(object DataSet, int startRecord, int maxRecords, string srcTable)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			// startRecord, maxRecords and srcTable are passed through unchanged, so paging follows
			// DbDataAdapter.Fill.
			m_DbDataAdapter.Fill((System.Data.DataSet)DataSet, startRecord, maxRecords, srcTable);
		}

		public void FillSchema(object DataSet, int SchemaType)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			// The int is cast to SchemaType without validation.
			m_DbDataAdapter.FillSchema((System.Data.DataSet)DataSet, (SchemaType)SchemaType);
		}

		public void FillSchemaTable(object DataTable, int SchemaType)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			m_DbDataAdapter.FillSchema((System.Data.DataTable)DataTable, (SchemaType)SchemaType);
		}

		public void FillSchemaWithSrcTable(object DataSet, int SchemaType, string SrcTable)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			m_DbDataAdapter.FillSchema((System.Data.DataSet)DataSet, (SchemaType)SchemaType, SrcTable);
		}

		public int Update(object DataStore)
		{
			if ( m_DbDataAdapter == null )
				throw new Exception("DbDataAdapter is not available.");

			// Chooses the overload by the runtime type of DataStore. Anything else, including
			// null, falls through to the ArgumentException. The returned count is the one
			// DbDataAdapter.Update reports.
			if ( DataStore is System.Data.DataSet )
				return m_DbDataAdapter.Update((System.Data.DataSet)DataStore);
			else if ( DataStore is System.Data.DataTable )
				return m_DbDataAdapter.Update((System.Data.DataTable)DataStore);
			
			throw new System.ArgumentException();
		}

		public int TableMappingCount
		{
			get
			{
				// Unlike the members above, the mapping members have no adapter null check.
				return m_DbDataAdapter.TableMappings.Count;
			}
		}

		public IDataTableMappingProxy get_TableMapping(int Index)
		{
			// Each call builds a new proxy, so two reads of the same index give different proxy
			// objects over one mapping.
			return new DataTableMappingProxy(m_DbDataAdapter.TableMappings[Index]);
		}

		public IDataTableMappingProxy AddTableMapping()
		{
			// The mapping starts empty and is added to the collection first; the returned proxy
			// wraps that same instance.
			System.Data.Common.DataTableMapping map = new System.Data.Common.DataTableMapping();
			m_DbDataAdapter.TableMappings.Add(map);
			return new DataTableMappingProxy(map);
		}

		public void RemoveTableMapping(object TableMapping)
		{
			// The Contains check makes removing a mapping that is not in the collection a no-op.
			if ( m_DbDataAdapter.TableMappings.Contains(TableMapping) )
				m_DbDataAdapter.TableMappings.Remove(TableMapping);
		}

		public void InsertTableMapping(int Index, object TableMapping)
		{
			// The object is handed to the collection as given, so type and index checks are the
			// collection's.
			m_DbDataAdapter.TableMappings.Insert(Index, TableMapping);
		}

		public void ClearTableMappings()
		{
			m_DbDataAdapter.TableMappings.Clear();
		}
		#endregion

		protected void DoFillError(object sender, FillErrorEventArgs e)
		{
			if ( m_EventHandler != null )
			{
				// Continue is a property and cannot be passed by ref, so it is copied to a local,
				// handed to the sink, and written back. The sink's choice then decides whether
				// filling goes on after the error.
				bool Cont = e.Continue;
				m_EventHandler.FillError( e.Errors, ref Cont, e );
				e.Continue = Cont;
			}
		}

		protected void DoRowUpdating(object sender, System.Data.Common.RowUpdatingEventArgs e)
		{
			// A row event may carry no table mapping, in which case both table names are sent as
			// empty strings; enumerations go out as ints for COM.
			if ( m_EventHandler != null )
				m_EventHandler.RowUpdating((int)e.StatementType, (int)e.Status, e.TableMapping != null ? e.TableMapping.DataSetTable : "" , e.TableMapping != null ? e.TableMapping.SourceTable : "", e.Command, e.Row, e.Errors);

		}

		protected void DoRowUpdated(object sender, System.Data.Common.RowUpdatedEventArgs e)
		{
			// Same flattening as DoRowUpdating, with RecordsAffected inserted after the status.
			if ( m_EventHandler != null )
				m_EventHandler.RowUpdated((int)e.StatementType, (int)e.Status, e.RecordsAffected, e.TableMapping != null ? e.TableMapping.DataSetTable : "" , e.TableMapping != null ? e.TableMapping.SourceTable : "", e.Command, e.Row, e.Errors);
		}

	}
}
