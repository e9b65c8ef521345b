using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IForeignKeyConstraintProxy.
	/// </summary>
	[Guid("F806C0C7-FA70-4150-A94E-7F021C48C459")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IForeignKeyConstraintProxy
	{
		/// <summary>
		/// Gets the underlying .NET ForeignKeyConstraint contained by this proxy.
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
		/// Column lists come back as ";"-separated names.
		/// </summary>
		String Columns
		{ get; }

		/// <summary>
		/// Name of the parent table.
		/// </summary>
		String RelatedTable
		{ get; }

		/// <summary>
		/// Parent columns, as a ";"-separated list.
		/// </summary>
		String RelatedColumns
		{ get; }

		/// <summary>
		/// The rule properties carry the integer values of AcceptRejectRule and Rule.
		/// </summary>
		int AcceptRejectRule
		{ get; set; }

		int DeleteRule
		{ get; set; }

		int UpdateRule
		{ get; set; }
		#endregion
	}

}
