using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents the .NET DbDataAdapter wrapped by a COM object.
	/// </summary>
	[Guid("97F04069-DB0A-46ED-84AD-020215E0DD81")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbDataAdapterProxy
	{
		/// <summary>
		/// Underlying adapter, exposed as an object so it can cross the COM boundary.
		/// </summary>
		object DbDataAdapter
		{ get; }

		/// <summary>
		/// Receives fill-error and row-update callbacks.
		/// </summary>
		IDbDataAdapterEvents EventHandler
		{ get; set; }
		
		/// <summary>
		/// The four command properties take and return command objects as untyped COM values.
		/// </summary>
		object SelectCommand
		{ get; set; }

		object UpdateCommand
		{ get; set; }

		object InsertCommand
		{ get; set; }

		object DeleteCommand
		{ get; set; }

		/// <summary>
		/// MissingMappingAction and MissingSchemaAction take the integer values of the matching
		/// System.Data enums.
		/// </summary>
		int MissingMappingAction
		{ get; set; }

		int MissingSchemaAction
		{ get; set; }

		#region Additional Properties
		/// <summary>
		/// Controls whether rows loaded by Fill are marked unchanged.
		/// </summary>
		bool AcceptChangesDuringFill
		{ get; set; }

		/// <summary>
		/// When true, a failed row update does not stop the rest of the batch.
		/// </summary>
		bool ContinueUpdateOnError
		{ get; set; }

		#endregion

		#region Methods
		/// <summary>
		/// Fill targets are passed as untyped objects.
		/// </summary>
		void FillTable (Object Table); 
		void FillDataSet (Object DataSet); 
		void FillDataSetWithSrcTable (Object DataSet, String srcTable); 
		
		/// <summary>
		/// startRecord is zero-based and maxRecords caps the rows loaded into srcTable.
		/// </summary>
		void FillDataSetPart (Object DataSet, int startRecord, int maxRecords, String srcTable); 
	
		/// <summary>
		/// SchemaType is the integer value of the SchemaType enum.
		/// </summary>
		void FillSchema (Object DataSet, int SchemaType); 
		void FillSchemaTable (Object DataTable, int SchemaType); 
		void FillSchemaWithSrcTable (Object DataSet, int SchemaType, String SrcTable); 

		/// <summary>
		/// Returns the number of rows updated in the data source.
		/// </summary>
		int Update (Object DataStore); 
		
		#region TableMapping
		/// <summary>
		/// Number of table mappings; valid indexes for get_TableMapping run from 0 to this count
		/// minus one.
		/// </summary>
		int TableMappingCount
		{ get; }

		/// <summary>
		/// Gets the DataTableMapping object at the specified index.
		/// </summary>
		/// <param name="Index">Index position</param>
		/// <returns>A DataTableMappingProxy interface representing a .NET DataTableMapping object.</returns>
		IDataTableMappingProxy get_TableMapping(int Index);


		/// <summary>
		/// Represents .NET TableMappings.Add method.
		/// </summary>
		/// <returns>An IDataTableMappingProxy interface representing the added .NET DataTableMapping 
		/// object.</returns>
		IDataTableMappingProxy AddTableMapping();

		/// <summary>
		/// Represents .NET TableMappings.Remove method.
		/// </summary>
		/// <param name="value">Thename of the System.Data.DataTable object to remove.</param>
		void RemoveTableMapping(object TableMapping);

		/// <summary>
		/// Represents .NET TableMappings.Insert method.
		/// </summary>
		/// <param name="index">The zero-based index where value will be inserted.</param>
		/// <param name="value">An IDataTableMappingProxy object representing a .NET DataTableMapping .</param>
		void InsertTableMapping(int Index, object TableMapping);

		/// <summary>
		/// Represents .NET TableMappings.Clear method.
		/// </summary>
		void ClearTableMappings();
		#endregion

		#endregion
	}

	/// <summary>
	/// Callback interface a COM client implements to receive adapter events.
	/// </summary>
	[Guid("A1A6A0A0-49D2-4D08-8659-AB87A35E68C4")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbDataAdapterEvents
	{
		/// <summary>
		/// Continue is passed by reference so the handler can decide whether Fill goes on after the
		/// error.
		/// </summary>
		void FillError (System.Exception Errors, ref bool Continue, object Args);

		/// <summary>
		/// StatementType and Status carry the integer values of the matching System.Data enums.
		/// </summary>
		void RowUpdating (int StatementType, int Status, 
			string DataSetTable, string SourceTable, 
			object Command, object Row, System.Exception Errors);

		/// <summary>
		/// RecordsAffected is the row count of the command just run.
		/// </summary>
		void RowUpdated (int StatementType, int Status, int RecordsAffected,
			string DataSetTable, string SourceTable, 
			object Command, object Row, System.Exception Errors);
	}
}
