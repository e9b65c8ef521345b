using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for Constraint.
	/// </summary>
	[Guid("5A9B8B4F-073D-479A-A527-7CABD6133087")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IConstraintProxy 
	{
		/// <summary>
		/// Gets the underlying .NET Constraint contained by this proxy.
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
		#endregion
	}
	
}
