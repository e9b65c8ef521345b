using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for UniqueConstraintProxy.
	/// </summary>
	[Guid("EAEB322A-5F94-4CD4-BB40-6CFB272820DC")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IUniqueConstraintProxy
	{
		/// <summary>
		/// Gets the underlying .NET UniqueConstraint contained by this proxy.
		/// </summary>
		object Constraint
		{ get; }

		/// <summary>
		/// Send to child class.
		/// </summary>
		ConstraintType ConstraintType
		{ get; }

		/// <summary>
		/// Gets or sets the name of the DataTable.
		/// </summary>
		String ConstraintName
		{ get; set; }

		/// <summary>
		/// Returns the parent table to add constraint to.
		/// </summary>
		IDataTableProxy Table
		{ get; }

		#region Methods
		/// <summary>
		/// Extended properties are keyed by any COM value.
		/// </summary>
		object get_ExtendedProperty(object Key);
		void set_ExtendedProperty(object Key, object Value);

		/// <summary>
		/// Constrained columns as a ";"-separated list of names.
		/// </summary>
		String Columns
		{ get; }
		
		/// <summary>
		/// True when this constraint backs the table's primary key.
		/// </summary>
		bool IsPrimaryKey
		{ get; }
		#endregion
	}
}
