using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents a DataSet interface.
	/// </summary>
	[Guid("02C038E2-7CAC-4F80-B519-BCD00D64178B")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataSetProxy
	{
		/// <summary>
		/// Represents .NET DataSet.
		/// </summary>
		object DataSet
		{ get; }

		/// <summary>
		/// Enter events handler.
		/// </summary>
		IDataSetEvents EventHandler
		{ get; set; }

		/// <summary>
		/// Represents .NET DataSet.Name property. Gets or sets the name of the DataSet.
		/// </summary>
		String Name
		{ get; set; }
		
		/// <summary>
		/// Represents .NET DataSet.CaseSensitive property. Gets or sets a value indicating whether string comparisons 
		/// within DataTable objects that belong to the DataSet are case-sensitive.
		/// </summary>
		Boolean CaseSensitive
		{ get; set; }

		/// <summary>
		/// Represents .NET DataSet.EnforceConstraints property. Gets or sets a value indicating whether constraint rules are 
		/// followed when attempting any update operation.
		/// </summary>
		Boolean EnforceConstraints
		{ get; set; }
		
		/// <summary>
		/// Represents .NET DataSet.HasErrors property. Gets a value indicating whether there are errors in any of the rows 
		/// in any of the tables of this DataSet.
		/// </summary>
		Boolean HasErrors
		{ get; }

		/// <summary>
		/// Represents .NET DataSet.Locale property. Gets or sets the locale information used to compare strings within the table. 
		/// </summary>
		String Locale
		{ get; set; }
		
		/// <summary>
		/// Represents .NET DataSet.Namespace property. Gets or sets the namespace of the DataSet. 
		/// </summary>
		String Namespace
		{ get; set; }
		
		/// <summary>
		/// Represents .NET DataSet.Prefix property. Gets or sets an XML prefix that aliases the namespace of the DataSet.
		/// </summary>
		String Prefix
		{ get; set; }
		
		/// <summary>
		/// Add custom user information.
		/// </summary>
		/// <param name="Key">The key to get the value.</param>
		/// <returns>An OLE variant representing the custom user information associated with the specified key.</returns>
		object get_ExtendedProperty(object Key);

		/// <summary>
		/// Add custom user information.
		/// </summary>
		/// <param name="Key">The key to store the value.</param>
		/// <param name="Value">The value to store in the dictionary.</param>
		void set_ExtendedProperty(object Key, object Value);

		#region Table
		/// <summary>
		/// Gets the number of DataTables contained within the collection.
		/// </summary>
		int TableCount
		{ get; }


		/// <summary>
		/// Gets a value indicating whether a table with the specified name exists.
		/// </summary>
		/// <param name="TableName">The name of the table to find.</param>
		/// <returns>bool value indicating if the specified table exists.</returns>
		bool TableExists(String TableName);


		/// <summary>
		/// Gets the table at the specified ordinal position.
		/// </summary>
		/// <param name="Index">The zero-based Index position of the table to return.</param>
		/// <returns>A DataTableProxy representing a .NET DataTable.</returns>
		IDataTableProxy get_Table(int Index);


		/// <summary>
		/// Gets the table with the specified name.
		/// </summary>
		/// <param name="TableName">The name of the table to return.</param>
		/// <returns>A DataTableProxy representing a .NET DataTable.</returns>
		IDataTableProxy get_TableByName(String TableName);
	
		/// <summary>
		/// Creates a table in this DataSet.
		/// </summary>
		/// <param name="TableName">The name of the table to create.</param>
		/// <returns>A DataTableProxy representing a .NET DataTable.</returns>
		IDataTableProxy AddTable(String TableName);


		/// <summary>
		/// Determines if the specified table can be removed from the collection.
		/// </summary>
		/// <param name="Table">The table object to test.</param>
		/// <returns>true if the table can be removed; otherwise false.</returns>
		bool CanRemoveTable(object Table);


		/// <summary>
		/// Determines if the specified table can be removed from the collection.
		/// </summary>
		/// <param name="TableName">The name of the table to test.</param>
		/// <returns>true if the table can be removed; otherwise false.</returns>
		bool CanRemoveTableByName(String TableName);

		/// <summary>
		/// Removes the specified DataTable from the collection.
		/// </summary>
		/// <param name="Table">The DataRelation to remove.</param>
		void RemoveTable(object Table);

		/// <summary>
		/// Removes the specified DataTable from the collection.
		/// </summary>
		/// <param name="TableName">The name of the table to remove.</param>
		void RemoveTableByName(String TableName);
		#endregion

		/// <summary>
		/// Returns the names of DataTable objects contained in the DataTableCollection in a comma
		/// separated string.
		/// </summary>
		string TableNames
		{ get; }

		/// <summary>
		/// Commits all the changes made to this DataSet since it was loaded or the last time
		/// AcceptChanges was called.
		/// </summary>
		void AcceptChanges();


		/// <summary>
		/// Rolls back all changes made to this DataSet since it was created, or since the last
		/// time AcceptChanges was called.
		/// </summary>
		void RejectChanges();


		/// <summary>
		/// Gets a value indicating whether this DataSet has changes, including new, deleted, or modified rows.
		/// </summary>
		/// <returns>true if this DataSet has changes; otherwise false.</returns>
		bool HasChanges();

		/// <summary>
		/// Gets a value indicating whether this DataSet has changes, including new, deleted, or modified rows, 
		/// filtered by DataRowState.
		/// </summary>
		/// <param name="RowStates">A bitwise combination of DataRowState values.</param>
		/// <returns>true if this DataSet has changes; otherwise false.</returns>
		bool HasChangesWithState(int RowStates);

		/// <summary>
		/// Clears the current DataSet and resets it to its original state.
		/// </summary>
		void Reset();

		/// <summary>
		/// Clears all tables and removes all relations and tables from the .NET DataSet.
		/// </summary>
		void Clear();

		/// <summary>
		/// Copies the structure of the DataSet, including all DataTable schemas, relations, and constraints. 
		/// </summary>
		/// <returns>A DataSetProxy object representing a new .NET DataSet with the same structure as the 
		/// underlying dataset.</returns>
		IDataSetProxy Clone();


		/// <summary>
		/// Copies the structure and the data for this DataSet.
		/// </summary>
		/// <returns>A DataSetProxy object representing a new .NET DataSet with the same structure and data as 
		/// the underlying dataset.</returns>
		IDataSetProxy Copy();


		/// <summary>
		/// Gets a copy of the DataSet that contains all changes made to it since it was last loaded or since
		/// AcceptChanges was called.
		/// </summary>
		/// <returns>A DataSetProxy object representing a new .NET DataSet that contains all changes made 
		/// to the dataset.</returns>
		IDataSetProxy GetChanges();

		/// <summary>
		/// MissingSchemaAction is the integer value of the matching enum; PreserveChanges keeps
		/// current values over incoming ones.
		/// </summary>
		void Merge(object DataSet, bool PreserveChanges, int MissingSchemaAction);
		/// <summary>
		/// Merges only the named table from the source DataSet.
		/// </summary>
		void MergeTable(object DataSet, string TableName, bool PreserveChanges, int MissingSchemaAction);

		/// <summary>
		/// Reads XML schema and data into the DataSet.
		/// </summary>
		/// <param name="Xml">An XML string representing XML schema and data to load.</param>
		void GetXml(out string Xml); 

		/// <summary>
		/// Returns the XML representation of the schema for a DataSet. The set-up properties Namespace, 
		/// DataSetName and Prefix properties of the the underlying dataset are written out as 
		/// attributes.
		/// </summary>
		/// <param name="XmlSchema">An XML string representing XML schema information contained in the DataSet.</param>
		void GetXmlSchema(out string XmlSchema);

		/// <summary>
		/// Infer the XML schema from the .NET DataSet. 
		/// </summary>
		/// <param name="FileName">An XML file that contains XML data or a string representing the file name to infer 
		/// the XML schema from.</param>
		/// <param name="Namespaces">Namespace.</param>
		void InferXmlSchema(string FileName, string Namespaces);

		/// <summary>
		/// Mode is the integer value of XmlReadMode or XmlWriteMode.
		/// </summary>
		void ReadXmlFromFile(string FileName, int Mode);
		/// <summary>
		/// Reads or writes the schema only, without any row data.
		/// </summary>
		void ReadXmlSchemaFromFile(string FileName);
		void WriteXmlToFile(string FileName, int Mode);
		void WriteXmlSchemaToFile(string FileName);

		#region Relations
		/// <summary>
		/// Gets the collection of child relations for this DataSet.
		/// </summary>
		int RelationCount
		{ get; }

		/// <summary>
		/// Gets a value indicating whether a relation exists with the specified name.
		/// </summary>
		/// <param name="RelationName">The name of the relation to find.</param>
		/// <returns>true if a relation exists with the specified name; otherwise false.</returns>
		bool RelationExists(string RelationName);

		/// <summary>
		/// Gets the relation at the specified ordinal position.
		/// </summary>
		/// <param name="index">The zero-based index of the relation to find.</param>
		/// <returns>An interface pointer representing a .NET DataRelation object, or a null reference if the
		/// specified relation does not exist.</returns>
		IDataRelationProxy get_Relation(int index);

		/// <summary>
		/// Gets the relation at the specified ordinal position.
		/// </summary>
		/// <param name="index">The zero-based index of the relation to find.</param>
		/// <returns>An interface pointer representing a .NET DataRelation object, or a null reference if the
		/// specified relation does not exist.</returns>
		IDataRelationProxy get_RelationByName(String Name);

		/// <summary>
		/// Creates a DataRelationProxy with the specified name, table and columns, and a value indicating 
		/// whether to create constraints.
		/// </summary>
		/// <param name="relationName">The name of the DataRelationProxy to create.</param>
		/// <param name="parentTableName">The name of the parent table in the DataRelationProxy.</param>
		/// <param name="childTableName">The name of the child table in the DataRelationProxy.</param>
		/// <param name="parentColumnNames">A list of columns in the parent tables.</param>
		/// <param name="childColumnNames">A list of columns in the child table.</param>
		/// <param name="createConstraints">true to create constraints; otherwise, false.</param>
		/// <param name="nested">Specify if the relation is going to be Nested on XML output</param>
		/// <returns>A DataRelationProxy originated from the specified parameters.</returns>
		IDataRelationProxy AddRelation(string relationName, string parentTableName, string childTableName, String parentColumnNames, String childColumnNames, bool createConstraints, bool nested);

		#region CanRemoveRelation
		/// <summary>
		/// Determines if the specified relation can be removed from the collection.
		/// </summary>
		/// <param name="relation">The interface pointer representing the .NET DataRelation object to test.</param>
		/// <returns>true if the column can be removed, otherwise false.</returns>
		bool CanRemoveRelation(object relation);

		/// <summary>
		/// Determines if the specified relation can be removed from the collection.
		/// </summary>
		/// <param name="name">The name of the DataRelationProxy to test.</param>
		/// <returns>true if the relation can be removed; otherwise false.</returns>
		bool CanRemoveRelationByName(String name);
		#endregion

		#region RemoveRelation
		/// <summary>
		/// Removes the specified DataRelation from the collection.
		/// </summary>
		/// <param name="relation">The DataRelation to remove.</param>
		void RemoveRelation(object relation);

		/// <summary>
		/// Removes a DataRelation from the collection.
		/// </summary>
		/// <param name="name">The DataRelationProxy to remove or Null value if the specified
		/// relation does not exist.</param>
		void RemoveRelationByName(String name);
		#endregion

		#endregion
		
		#region XMLStream
		
		/// <summary>
		/// The stream methods exchange XML as byte arrays so it can cross COM without a file.
		/// </summary>
		void ReadXmlFromStream(byte[] data);
		void ReadXmlSchemaFromStream(byte[] data);
		/// <summary>
		/// Returns the DataSet's XML with data, as bytes.
		/// </summary>
		byte[] WriteXmlToStream();
		/// <summary>
		/// Returns only the schema, as bytes.
		/// </summary>
		byte[] WriteXmlSchemaToStream();

		#endregion
	}
}
