using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataTableProxy.
	/// </summary>
	[Guid("860FB350-027D-4271-B1CD-AFEBC5411D9E")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataTableProxy
	{

		/// <summary>
		/// Gets the underlying .NET DataTable contained by this proxy.
		/// </summary>
		object Table
		{ get; }

		#region Properties
		/// <summary>
		/// Browse trough computed rows on a data table.
		/// </summary>
		object CurrentRow
		{ get; set; }

		/// <summary>
		/// Enter events handler.
		/// </summary>
		IDataTableEvents EventHandler
		{ get; set; }

		/// <summary>
		/// Gets or sets the name of the DataTable.
		/// </summary>
		String TableName
		{ get; set; }
		
		/// <summary>
		/// Gets the number of columns in the underline .NET table.
		/// </summary>
		int ColumnCount
		{ get; }

		#endregion

		#region Methods

		/// <summary>
		/// Represents .NET Columns.Contains() method. Gets a value indicating whether a column 
		/// with the specified name exists in the collection.
		/// </summary>
		/// <param name="ColumnName">The ColumnName to look for.</param>
		/// <returns>true if a column exists with the specified name; otherwise false.</returns>
		bool ColumnExists(string ColumnName);

		/// <summary>
		/// Get the column from the .NET table given its index.
		/// </summary>
		/// <param name="index">Index position</param>
		/// <returns>A IDataColumnProxy interface representing a .NET DataColumn object.</returns>
		IDataColumnProxy get_Column(int index);
	
		/// <summary>
		/// Get the column from the .NET table given its name.
		/// </summary>
		/// <param name="ColumnName">The column name.</param>
		/// <returns>A IDataColumnProxy interface representing a .NET DataColumn object.</returns>
		IDataColumnProxy get_ColumnByName(String ColumnName);

		/// <summary>
		/// Represents .NET Colums.Add() method.
		/// </summary>
		/// <param name="ColumnName">Name of the column to add.</param>
		/// <param name="TypeCode">Type code of the column to add.</param>
		/// <returns>An IDataColumnProxy interface representing the .NET DataColumn object
		/// that was added.</returns>
		IDataColumnProxy AddColumn(String ColumnName, int TypeCode);

		/// <summary>
		/// Represents .NET Colums.Add() method. Type is given as string.
		/// </summary>
		/// <param name="ColumnName">Name of the column to add.</param>
		/// <param name="TypeName">Name of the type of the column to add.</param>
		/// <returns>An IDataColumnProxy interface representing the .NET DataColumn object
		/// that was added.</returns>
		IDataColumnProxy AddColumn2(String ColumnName, String TypeName);

		/// <summary>
		/// Represents .NET Colums.Add() method (overloaded version for calculated column).
		/// </summary>
		/// <param name="ColumnName">Name of the column to add.</param>
		/// <param name="TypeCode">Type code of the column to add.</param>
		/// <param name="Expression">Calculation Expression</param>
		/// <returns>An IDataColumnProxy interface representing the .NET DataColumn object
		/// that was added.</returns>
		IDataColumnProxy AddCalculatedColumn(String ColumnName, int TypeCode, String Expression);

		/// <summary>
		/// Represents .NET Colums.Add() method (overloaded version for calculated column).
		/// </summary>
		/// <param name="ColumnName">Name of the column to add.</param>
		/// <param name="TypeName">Name of the type of the column to add.</param>
		/// <param name="Expression">Calculation Expression</param>
		/// <returns>An IDataColumnProxy interface representing the .NET DataColumn object
		/// that was added.</returns>
		IDataColumnProxy AddCalculatedColumn2(String ColumnName, String TypeName, String Expression);

		/// <summary>
		/// Represents .NET Columns.CanRemove() method.
		/// </summary>
		/// <param name="ColumnName">The column to validate removal.</param>
		/// <returns>true if the column can be removed; otherwise false.</returns>
		bool CanRemoveColumn(object Column);

		/// <summary>
		/// Represents .NET Columns.CanRemove() method (overloaded version).
		/// </summary>
		/// <param name="ColumnName">The name of the column to validate removal.</param>
		/// <returns>true if the column can be removed; otherwise false.</returns>
		bool CanRemoveColumnByName(String ColumnName);

		/// <summary>
		/// Represents .NET Columns.Remove() method.
		/// </summary>
		/// <param name="ColumnName">The column to remove.</param>
		void RemoveColumn(object Column);

		/// <summary>
		/// Represents .NET Columns.Remove() method (overloaded version).
		/// </summary>
		/// <param name="ColumnName">The name of the column to remove.</param>
		void RemoveColumnByName(String ColumnName);

		/// <summary>
		/// Represents .NET PrimaryKey property. Gets or sets the columns as an array as the prime key for 
		/// the table.
		/// </summary>
		String PrimaryKey
		{ get; set; }

		/// <summary>
		/// Represents .NET HasErrors property.	Gets a value indicating whether there are errors 
		/// in any of the rows in any of the tables of DataSet to which the table belongs.
		/// </summary>
		Boolean HasErrors
		{ get; }


		/// <summary>
		/// Represents .NET CaseSensitive property. Gets or sets a value indicating 
		/// whether string comparisons within the table are case sensitive.
		/// </summary>
		Boolean CaseSensitive
		{ get; set; }


		/// <summary>
		/// Represents .NET DisplayExpression property. Gets or sets the expression that will return a 
		/// value used to represent this table in the UI.
		/// </summary>
		String DisplayExpression
		{ get; set; }
		
		/// <summary>
		/// Represents .NET Locale property. Gets or sets the locale information used 
		/// to compare strings within the table.
		/// </summary>
		String Locale
		{ get; set; }

		/// <summary>
		/// Represents .NET MinimumCapacity property. Gets or sets the initial starting 
		/// size for this table.
		/// </summary>
		int MinimumCapacity
		{ get; set; }

		/// <summary>
		/// Represents .NET Namespace property. Gets or sets the namespace for the 
		/// DataTable.
		/// </summary>
		String Namespace
		{ get; set; }

		/// <summary>
		/// Represents .NET Prefix property. Gets or sets the namespace for the 
		/// DataTable.
		/// </summary>
		String Prefix
		{ get; set; }

		/// <summary>
		/// Represents .NET DataTable.Clear() method. Clears the table of all data.
		/// </summary>
		void Clear();

		/// <summary>
		/// Represents .NET DataTable.Clone() method. Copies the structure of the DataTable, 
		/// including all DataTable schemas and constraints.
		/// </summary>
		/// <returns>An IDataTableProxy proxy interface representing a new .NET table with the same structure
		/// as the original table.</returns>
		IDataTableProxy Clone();

		/// <summary>
		/// Represents .NET DataTable.Copy() method. Copies both the structure and data for the table.
		/// </summary>
		/// <returns>An IDataTableProxy proxy interface representing a new .NET table with the same structure
		/// and contents as the original table.</returns>
		IDataTableProxy Copy();

		/// <summary>
		/// Represents .NET DataTable.GetChanges() method. Gets a copy of the DataTable containing 
		/// all changes made to it since it was last loaded, or since AcceptChanges was called.
		/// </summary>
		/// <returns>A new .NET table containing all changes made after loading the table or after a
		/// call to AcceptChanges.</returns>
		IDataTableProxy GetChanges();

		/// <summary>
		/// Represents .NET DataTable.Compute() method. Computes the given expression on the
		/// current rows that pass the filter criteria.
		/// </summary>
		/// <param name="expression">The expression to compute.</param>
		/// <param name="filter">A filter to limit the rows that are evaluated.</param>
		object Compute(String expression, String filter);

		/// <summary>
		/// Represents System.Data.DataTable.AcceptChanges() method. Commits changes made to this table since the 
		/// last time AcceptChanges was called.
		/// </summary>
		void AcceptChanges();

		/// <summary>
		/// Represents System.Data.DataTable.RejectChanges() method. Rolls back all changes made to the table since it
		/// was loaded or the last time AcceptChanges was called.
		/// </summary>
		void RejectChanges();

		/// <summary>
		/// Extended properties are keyed by any COM value and stored on the table.
		/// </summary>
		object get_ExtendedProperty(object Key);
		void set_ExtendedProperty(object Key, object Value);

		/// <summary>
		/// Error text of the current row.
		/// </summary>
		String RowError
		{ get; set; }

		/// <summary>
		/// State of the current row as the integer value of DataRowState.
		/// </summary>
		int RowState
		{ get; }

		/// <summary>
		/// Number of constraints; valid indexes for get_Constraint run from 0 to this count minus
		/// one.
		/// </summary>
		int ConstraintCount
		{ get; }

		/// <summary>
		/// Get the contraint from the table given its index.
		/// </summary>
		/// <param name="index">Index position</param>
		/// <returns>A IConstraintProxy interface representing a .NET contraint object.</returns>
		IConstraintProxy get_Constraint(int index);
		
		/// <summary>
		/// Get the constraint from the table given its name.
		/// </summary>
		/// <param name="Name">Constraint name.</param>
		/// <returns>A ConstraintProxy interface representing a .NET DataTable object.</returns>
		IConstraintProxy get_ConstraintByName(String Name);

		/// <summary>
		/// Represents .NET Constraints.Add() method.
		/// </summary>
		/// <param name="Name">Unique Constraint name.</param>
		/// <param name="Columns">Comma-delimited .Columns string.</param>
		/// <param name="PrimaryKey">Constraint represents a primary key.</param>
		/// <returns>IUniqueConstraintProxy proxy interface representing .NET UniqueConstraint object.</returns>
		IUniqueConstraintProxy AddUniqueConstraint (String Name, String columnNames, bool isPrimaryKey);

		/// <summary>
		/// Represents .NET Constraints.Add() method.
		/// </summary>
		/// <param name="Name">Unique Constraint name.</param>
		/// <param name="ParentTableName">Parent table name.</param>
		/// <param name="ParentColumns">Comma-delimited parent .Columns string.</param>
		/// <param name="ChildColumns">Comma-delimited child .Columns string.</param>
		/// <param name="AcceptRejectRule">AcceptRejectRule.</param>
		/// <param name="DeleteRule">DeleteRule.</param>
		/// <param name="UpdateRule">UpdateRule.</param>
		/// <returns>IUniqueConstraintProxy proxy interface representing .NET UniqueConstraint object.</returns>
		IForeignKeyConstraintProxy AddForeignKeyConstraint (String Name, String parentTableName, String parentColumnNames, String childColumnNames, int acceptRejectRule, int deleteRule, int updateRule);

		/// <summary>
		/// Determines if the specified Constraint can be removed from the collection.
		/// </summary>
		/// <param name="Constraint">The DataColumn to test whether it can be removed.</param>
		/// <returns>true if the column can be removed, otherwise false.</returns>
		bool CanRemoveConstraint(object Constraint);

		/// <summary>
		/// Determines if the specified Constraint can be removed from the collection.
		/// </summary>
		/// <param name="Name">The Constraint name to test whether it can be removed.</param>
		/// <returns>true if the column can be removed, otherwise false.</returns>
		bool CanRemoveConstraintByName(String Name);

		/// <summary>
		/// Remove the specified Constraint from the collection.
		/// </summary>
		/// <param name="Name">The Constraint name to remove.</param>
		void RemoveConstraint(object Constraint);

		/// <summary>
		/// Remove the specified Constraint from the collection.
		/// </summary>
		/// <param name="Name">The Constraint name to remove.</param>
		void RemoveConstraintByName(String Name);
 
		/// <summary>
		/// Locates a specific row in the table by the column names and an array of column 
		/// values, and visits the row.
		/// </summary>
		/// <param name="KeyFields">List of key fields sepatated by ";" to search for.</param>
		/// <param name="Value">The value to search in the KeyField.</param>
		/// <param name="CaseSensitive">Case sensitive search.</param>
		/// <param name="PartialKey">Use partial key search.</param>
		/// <param name="FromBeginning">Wraps the operation to start from the first record.</param>
		/// <returns>True if the row was located in the table.</returns>
		bool Locate(String KeyFields, object Value, bool CaseSensitive, bool PartialKey, bool FromBeginning);

		/// <summary>
		/// Locates a specific row in the table by the column names and an array of column 
		/// values, and visits the row.
		/// </summary>
		/// <param name="KeyFields">List of key fields sepatated by ";" to search for.</param>
		/// <param name="Value">An array of values to search in the KeyField.</param>
		/// <param name="CaseSensitive">Case sensitive search.</param>
		/// <param name="PartialKey">Use partial key search.</param>
		/// <param name="FromBeginning">Wraps the operation to start from the first record.</param>
		/// <returns>True if the row was located in the table.</returns>
		bool LocateValues(String KeyFields, object[] Values, bool CaseSensitive, bool PartialKey, bool FromBeginning);

		#endregion
		
	}

	/// <summary>
	/// Callback interface a COM client implements to receive table events; Row carries the affected
	/// row and Action the change action as an integer.
	/// </summary>
	[Guid("E09E6911-F8E1-459E-87E1-ACCF4678D9A4")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataTableEvents
	{
		/// <summary>
		/// ProposedValue is passed by reference, so a handler can replace the value before it is
		/// stored.
		/// </summary>
		void ColumnChanging (string ColumnName, ref object ProposedValue, object Row);
		void ColumnChanged (string ColumnName, ref object ProposedValue, object Row);
		/// <summary>
		/// Action carries the DataRowAction value as an integer.
		/// </summary>
		void RowChanging (int Action, object Row); 
		void RowChanged (int Action, object Row); 
		void RowDeleting (int Action, object Row); 
		void RowDeleted (int Action, object Row);
		/// <summary>
		/// Action in the collection events carries the CollectionChangeAction value as an integer.
		/// </summary>
		void ColumnsChanged (int Action, string ColumnName); 
		void ConstraintsChanged (int Action, string ConstraintName); 
		void ChildRelationsChanged (int Action, string RelationName); 
		void ParentRelationsChanged (int Action, string RelationName);
	}

}
