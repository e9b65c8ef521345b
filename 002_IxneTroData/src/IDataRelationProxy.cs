using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataRelationProxy.
	/// </summary>
	[Guid("8FFFAE30-73A6-4970-9FDF-0F46742B65AE")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataRelationProxy
	{
		/// <summary>
		/// Gets the underlying .NET DataRelation contained by this proxy.
		/// </summary>
		object DataRelation
		{ get; }

		#region Properties
		/// <summary>
		/// Gets or sets the name of the DataRelation.
		/// </summary>
		String RelationName
		{ get; set; }

		/// <summary>
		/// Gets the child columns of this DataRelation.
		/// </summary>
		String ChildColumns
		{ get; }

		/// <summary>
		/// Gets the child constraint of this DataRelation.
		/// </summary>
		IForeignKeyConstraintProxy ChildKeyConstraint
		{ get; }

		/// <summary>
		/// Gets the child table of this DataRelation.
		/// </summary>
		IDataTableProxy ChildTable
		{ get; }

		/// <summary>
		/// Gets the parent columns of this DataRelation.
		/// </summary>
		String ParentColumns
		{ get; }

		/// <summary>
		/// Gets the parent constraint of this DataRelation.
		/// </summary>
		IUniqueConstraintProxy ParentKeyConstraint
		{ get; }

		/// <summary>
		/// Gets the parent table of this DataRelation.
		/// </summary>
		IDataTableProxy ParentTable
		{ get; }

		/// <summary>
		/// Gets the DataSetProxy to which this DataRelation belongs.
		/// </summary>
		IDataSetProxy DataSet
		{ get; }
		
		/// <summary>
		/// Gets or sets a value indicating whether relations are nested.
		/// </summary>
		bool Nested
		{ get; set; }

		#endregion
	}
}
