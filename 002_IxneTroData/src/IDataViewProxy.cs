using System;
using System.Runtime.InteropServices;
using System.Data;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents a .NET DataView wrapped by a COM object.
	/// </summary>
	[Guid("70BC6090-D31A-4A6E-B201-F760BA36F465")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataViewProxy
	{
		/// <summary>
		/// Gets the underlying .NET DataTable of the view.
		/// </summary>
		object Table
		{ get; }

		/// <summary>
		/// Gets the underlying .NET DataView contained by this proxy.
		/// </summary>
		object View
		{ get; }

		/// <summary>
		/// Row the view is positioned on.
		/// </summary>
		object CurrentRowView
		{ get; set; }

		/// <summary>
		/// Receives list-change callbacks.
		/// </summary>
		IDataViewEvents EventHandler
		{ get; set; }

		/// <summary>
		/// Proxy for the view's table, unlike Table, which returns the bare object.
		/// </summary>
		IDataTableProxy TableProxy
		{ get; }

		String TableName
		{ get; }

		/// <summary>
		/// Allow flags control whether rows may be deleted, edited or added through the view.
		/// </summary>
		bool AllowDelete
		{ get; set; }

		bool AllowEdit
		{ get; set; }

		bool AllowNew
		{ get; set; }

		/// <summary>
		/// Sorts by primary key when Sort is empty.
		/// </summary>
		bool ApplyDefaultSort
		{ get; set; }

		String RowFilter
		{ get; set; }

		/// <summary>
		/// RowStateFilter is the integer value of DataViewRowState.
		/// </summary>
		int RowStateFilter
		{ get; set; }

		/// <summary>
		/// Sort expression, for example "Name DESC".
		/// </summary>
		String Sort
		{ get; set; }

		/// <summary>
		/// Row properties below refer to the current row view.
		/// </summary>
		String RowError
		{ get; set; }

		/// <summary>
		/// State of the current row as the integer value of DataRowState.
		/// </summary>
		int RowState
		{ get; }

		/// <summary>
		/// True while the current row view is being edited.
		/// </summary>
		bool RowViewIsEdit
		{ get; }

		/// <summary>
		/// True for a row added but not yet committed.
		/// </summary>
		bool RowViewIsNew
		{ get; }

		/// <summary>
		/// Version of the current row as the integer value of DataRowVersion.
		/// </summary>
		int RowVersion
		{ get; }

		/// <summary>
		/// Seek searches on the view's sort key; SeekValues takes one value per sort column.
		/// </summary>
		bool Seek(object Key);

		bool SeekValues(object[] Keys);
	}
}
