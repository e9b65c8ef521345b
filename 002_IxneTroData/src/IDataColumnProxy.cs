using System;
using System.Runtime.InteropServices;
using System.Data;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataColumnProxy.
	/// </summary>
	[Guid("EF432A91-C7D2-4CBA-871E-A8068ED86BB9")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataColumnProxy
	{
		/// <summary>
		/// Gets the underlying .NET DataColumn contained by this proxy.
		/// </summary>
		DataColumn Column
		{ get; }

		#region Properties
		/// <summary>
		/// Gets or sets whether null values are allowed in this column for 
		/// rows belonging to the table.
		/// </summary>
		bool AllowDBNull
		{ get; set; }
		
		/// <summary>
		/// Gets or sets a value indicating whether the column automatically increments
		/// the value of the column for new rows added to the table.
		/// </summary>
		bool AutoIncrement
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the starting value for a column that has its AutoIncrement 
		/// property set to true.
		/// </summary>
		long AutoIncrementSeed
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the increment used by a column with its AutoIncrement property 
		/// set to true.
		/// </summary>
		long AutoIncrementStep
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the caption for the column.
		/// </summary>
		string Caption
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the MappingType of the column. 
		/// </summary>
		int ColumnMapping
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the name of the column within the Columns collection.
		/// </summary>
		string ColumnName
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the type of data stored in the column.
		/// </summary>
		System.Type DataType
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the default value for the column when creating new rows.
		/// </summary>
		object DefaultValue
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the expression used to filter rows, calculate the values in a 
		/// column, or create an aggregate column.
		/// </summary>
		string Expression
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the maximum length of a text column.
		/// </summary>
		int MaxLength
		{ get; set; }
		
		/// <summary>
		/// Gets or sets the namespace of the DataColumn.
		/// </summary>
		string Namespace
		{ get; set; }
		
		/// <summary>
		/// Gets the position of the column in the Columns collection.
		/// </summary>
		int Ordinal
		{ get; }
		
		/// <summary>
		/// Gets or sets an XML prefix that aliases the namespace of the DataTable.
		/// </summary>
		string Prefix
		{ get; set; }
		
		/// <summary>
		/// Gets or sets a value indicating whether the column allows changes after a 
		/// row has been added to the table.
		/// </summary>
		bool ReadOnly
		{ get; set; }
		
		/// <summary>
		/// Gets the DataTable to which the column belongs.
		/// </summary>
		System.Data.DataTable Table
		{ get; }
		
		/// <summary>
		/// Gets or sets a value indicating whether the values in each row of the column 
		/// must be unique.
		/// </summary>
		bool Unique
		{ get; set; }

		/// <summary>
		/// Gets the type code for the type of data stored in the column.
		/// </summary>
		int DataTypeCode
		{ get; set; }

		#endregion

		#region Methods

		/// <summary>
		/// Add custom user information to the column.
		/// </summary>
		/// <param name="Key">The key to get the value.</param>
		/// <returns>The value associated with the specified key, or a null reference if 
		/// the specified key does not exist.</returns>
		object get_ExtendedProperty(object Key);

		/// <summary>
		/// Add custom user information to the column.
		/// </summary>
		/// <param name="Key">The key to store the value.</param>
		/// <param name="Value">The value to store in the dictionary.</param>
		void set_ExtendedProperty(object Key, object Value);

		#endregion
		
	}
}
