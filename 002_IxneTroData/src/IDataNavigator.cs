/*
 * COM interface, registered as IUnknown-based, for walking a table row by row: it exposes a record
 * count, a current record number and bookmark, an EOF flag, relative and absolute moves,
 * per-column reads and writes by index, row add, edit and delete, an explicit row enumeration, and
 * key-field searches.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataNavigator.
	/// </summary>
	[Guid("15C2C37C-35F9-4276-BBEF-E8AE4EA25054")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataNavigator
	{
		int RecordCount
		{ get; }
	    
		int RecordNo
		{
			get;
			set;
		}
	    
		long Bookmark
		{
			get;
			set;
		}
	    
		bool EOF
		{ get; }

		void UpdateCursorPos();
		
		void RestartPosition();
		
		void MoveNext(int Skip);
		
		void MovePrev(int Skip);
		
		void MoveFirst();
		
		void MoveLast();
		
		bool MoveToBookmark(long Bookmark);
		
		/// <summary>
		/// The column value comes back through an out parameter rather than as a return value.
		/// </summary>
		void get_ColumnValue(int index, out object value);
		
		void set_ColumnValue(int index, object value);
		
		bool IsColumnNull(int index);
		
		void AddRow();
		
		void BeginEditRow();
		
		void EndEditRow();
		
		void CancelEditRow();
		
		void DeleteRow();
		
		void RowEnumBegin();
		
		void RowEnumEnd();
		
		void RowEnumReset();
		
		bool RowEnumNext();
	    
		bool Locate(String KeyFields,object Value,bool CaseSensitive, bool PartialKey, bool FromBeginning);

		bool LocateValues(String KeyFields,object[] Values,bool CaseSensitive, bool PartialKey,
			bool FromBeginning);
	}
}
