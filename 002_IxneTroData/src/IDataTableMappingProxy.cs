using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataTableMappingProxy.
	/// </summary>
	[Guid("AAC61E2C-7614-4F7F-9905-D75A15DF7D78")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataTableMappingProxy
	{
		#region Properties
		/// <summary>
		/// Gets the underlying .NET DataTableMapping contained by this proxy.
		/// </summary>
		object DataTableMapping
		{ get; }

		/// <summary>
		/// Gets or sets the name of the table within the DataSet to map to.
		/// </summary>
		string DataSetTable
		{ get; set; }

		/// <summary>
		/// Gets or sets the name of the table within the data source to map to.
		/// </summary>
		string SourceTable
		{ get; set; }
		
		/// <summary>
		/// Gets the number of System.Data.Common.DataColumnMapping objects within 
		/// the DataTableMapping object.
		/// </summary>
		int ColumnMappingCount
		{ get; }
		#endregion

		#region Methods
		/// <summary>
		/// Get the table from the .NET DataTableMapping object given its index.
		/// </summary>
		/// <param name="Index">Index position</param>
		/// <returns>A IDataColumnMappingProxy interface representing a .NET DataColumnMapping object.</returns>
		IDataColumnMappingProxy get_ColumnMapping(int Index);


		/// <summary>
		/// Represents .NET ColumnMappings.Add method.
		/// </summary>
		/// <returns>An IDataColumnMappingProxy interface representing the added .NET DataColumnMapping 
		/// object.</returns>
		IDataColumnMappingProxy AddColumnMapping();

		/// <summary>
		/// Represents .NET ColumnMappings.Remove method.
		/// </summary>
		/// <param name="ColumnMapping">An IDataColumnMappingProxy interface representing the .NET 
		/// DataColumnMapping object to Remove.</param>
		void RemoveColumnMapping(object ColumnMapping);

		/// <summary>
		/// Represents .NET ColumnMappings.Insert method.
		/// </summary>
		/// <param name="Index">The zero-based index where the mapping will be inserted.</param>
		/// <param name="ColumnMapping">The DataColumnMapping object to insert.</param>
		void InsertColumnMapping(int Index, object ColumnMapping);

		/// <summary>
		/// Represents .NET ColumnMappings.Clear method.
		/// </summary>
		void ClearColumnMappings();

		#endregion
	}
}
