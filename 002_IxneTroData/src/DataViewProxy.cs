using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Data;

namespace IxneTro.Data
{
	/// <summary>
	/// Implementation of IDataViewProxy interface.
	/// </summary>
	[Guid("5E83A2B5-3CF5-4199-9477-5B4F1A6FB3BF")]
	public class DataViewProxy : MarshalByRefObject, IDataViewProxy, IDataNavigator 
	{
		/// <summary>
		/// Creates new instance of DataViewProxy class using an original DataView.
		/// </summary>
		/// <param name="view">Original DataView.</param>
		public DataViewProxy(object view)
		{
			// The cast throws InvalidCastException when the host passes anything other than a
			// DataView; the table is always taken from the view.
			m_View = (DataView) view;
			m_Table = m_View.Table;
		}

		/// <summary>
		/// Creates new instance of DataViewProxy class using an original DataTable.
		/// </summary>
		/// <param name="table">Original DataTable.</param>
		/// <param name="CreateView">When true creates view using table otherwise default view is used.</param>
		public DataViewProxy(object table, bool CreateView)
		{
			// The cast throws InvalidCastException for a non-DataTable argument.
			m_Table = (DataTable) table;
			if (CreateView)
			{
				m_View = new DataView(m_Table);
			}
			else
			{
				// The default view is shared by every user of the table, so filter and sort
				// changes made here are seen by them too.
				m_View = m_Table.DefaultView;
				m_SharedView = true;
			}
		}

		/// <summary>
		/// Creates new instance of DataViewProxy class using an original DataSet and table name.
		/// </summary>
		/// <param name="ADataSet">Original DataSet.</param>
		/// <param name="ATableName">Table name</param>
		/// <param name="CreateView">When true creates view using table otherwise default view is used.</param>
		public DataViewProxy(object ADataSet, string ATableName, bool CreateView)
		{
			DataSet ds = (DataSet) ADataSet;
			// Checked first so a missing name gives a clear ArgumentException rather than a null
			// table and a later NullReferenceException.
			if (ds.Tables.Contains(ATableName))
			{
				m_Table = ds.Tables[ATableName];
			}
			else
			{
				throw new ArgumentException("DataSet does not contain table " + ATableName);
			}
			if (CreateView)
			{
				m_View = new DataView(m_Table);
			}
			else
			{
				m_View = m_Table.DefaultView;
				m_SharedView = true;
			}
		}

		/// <summary>
		/// Destroys object.
		/// </summary>
		~DataViewProxy()
		{
			// Clearing the handler unhooks ListChanged before the view is disposed.
			EventHandler = null;
			if (m_View != null && !m_SharedView)
			{
				// A table's shared DefaultView is left alone because other users still rely on it.
				m_View.Dispose();
			}
		}

		/// <summary>
		/// Holds table.
		/// </summary>
		public object Table
		{
			get { return m_Table; }
		}

		/// <summary>
		/// Holds data view.
		/// </summary>
		public object View
		{
			get { return m_View; }
		}

		/// <summary>
		/// Holds current row view.
		/// </summary>
		public object CurrentRowView
		{
			get
			{
				return m_CurrentRowView;
			}
			set
			{
				m_CurrentRowView = (DataRowView) value;
				// A row set directly has no known position; UpdateCursorPos can recover it by
				// scanning.
				m_RecordNo = -1;
			}
		}

		/// <summary>
		/// Holds current event hanlder object.
		/// </summary>
		public IDataViewEvents EventHandler
		{
			get
			{
				return m_EventHandler;
			}
			set
			{
				// Same handler again: returning early keeps the delegate from being subscribed
				// twice.
				if (m_EventHandler == value)
				{
					return;
				}
				// The single cached delegate is detached before a new handler is installed, so at
				// most one subscription is live at any time.
				if (m_EventHandler != null && m_OnListChanged != null)
				{
					m_View.ListChanged -= m_OnListChanged;
				}
				m_EventHandler = value;
				if (m_EventHandler != null)
				{
					if (m_OnListChanged == null)
					{
						m_OnListChanged = new ListChangedEventHandler(DoListChanged);
					}
					m_View.ListChanged += m_OnListChanged;
				}
			}
		}

		/// <summary>
		/// Returns proxy object to work with this table directly.
		/// </summary>
		public IDataTableProxy TableProxy
		{
			get
			{
				// A new wrapper is made on every read, so two reads never return the same object.
				return new DataTableProxy(m_Table);
			}
		}

		/// <summary>
		/// Returns table name.
		/// </summary>
		public string TableName
		{
			get
			{
				return m_Table.TableName;
			}
		}

		// Implementation of IDataNavigator interface.

		/// <summary>
		/// Returns record count in this view.
		/// </summary>
		public int RecordCount
		{
			get
			{
				return m_View.Count;
			}
		}

		/// <summary>
		/// Updates row data using record no.
		/// </summary>
		private void UpdateRowByPosition()
		{
			// Every invalid position ends as -1 with no current row, which is what EOF reports.
			m_CurrentRowView = null;
			if (m_View == null)
			{
				m_RecordNo = -1;
				return;
			}
			if (m_RecordNo < 0 || m_RecordNo >= m_View.Count)
			{
				m_RecordNo = -1;
			}
			if (m_RecordNo >= 0)
			{
				m_CurrentRowView = m_View[m_RecordNo];
			}
		}

		/// <summary>
		/// Holds record no.
		/// </summary>
		public int RecordNo
		{
			get
			{
				return m_RecordNo;
			}
			set
			{
				m_RecordNo = value;
				UpdateRowByPosition();
			}
		}

		/// <summary>
		/// Holds a bookmark.
		/// </summary>
		public long Bookmark
		{
			get
			{
				if (m_CurrentRowView != null)
				{
					// High 32 bits hold the record number and the low 32 bits the row hash. A
					// negative hash sign-extends into the high half; for example, record 3 with
					// hash -1 gives 0x2FFFFFFFF, which reads back as record 2. The record number
					// is only a search start point, so a match is still found.
					return m_CurrentRowView.Row.GetHashCode() + ((long) m_RecordNo << 32);
				}
				return 0;
			}
			set
			{
				MoveToBookmark(value);
			}
		}

		/// <summary>
		/// Returns true when EOF.
		/// </summary>
		public bool EOF
		{
			get
			{
				// EOF means only that there is no current row; it is also true before the first
				// move.
				return m_CurrentRowView == null;
			}
		}

		/// <summary>
		/// Seek current row and updates record no in case when move goes without records set instance.
		/// </summary>
		public void UpdateCursorPos()
		{
			// Without a current row or view the position cannot be known, so it is reset to -1.
			if ((m_CurrentRowView == null) || (m_View == null))
			{
				m_RecordNo = -1;
				return;
			}
			int lastPos = m_RecordNo;
			int checkPos = 0;
			int count = m_View.Count;

			// The saved position is a hint. At or before the start the scan runs forward, at or
			// past the end it runs backward, and otherwise it fans out both ways from the hint, so
			// a row that moved only a little is found quickly.
			if (lastPos <= 0)
			{
				for (int i = 0; i < count; i++)
				{
					if (m_View[i].Equals(m_CurrentRowView))
					{
						m_RecordNo = i;
						return;
					}
				}
			}
			else
				if (lastPos >= count - 1)
			{
				for (int i = count - 1; i >= 0; i--)
				{
					if (m_View[i].Equals(m_CurrentRowView))
					{
						m_RecordNo = i;
						return;
					}
				}
			}
			else
			{
				// The radius max(lastPos, count - lastPos) covers both ends. For example, with
				// lastPos = 2 and count = 10 the radius is 8, so indices 0 to 10 are probed, with
				// out-of-range ones skipped.
				for (int radius = Math.Max(lastPos, count - lastPos), distance = 0; distance <= radius; distance++)
				{
					checkPos = lastPos - distance;
					if (checkPos >= 0 && (m_View[checkPos].Equals(m_CurrentRowView)))
					{
						m_RecordNo = checkPos;
						return;
					}
					checkPos = lastPos + distance;
					if (checkPos < count && (m_View[checkPos].Equals(m_CurrentRowView)))
					{
						m_RecordNo = checkPos;
						return;
					}
				}
			}
			m_RecordNo = -1;
		}

		/// <summary>
		/// Restarts all cursor.
		/// </summary>
		public void RestartPosition()
		{
			m_CurrentRowView = null;
			m_RecordNo = -1;
		}

		/// <summary>
		/// Moves cursor to next record.
		/// </summary>
		public void MoveNext(int Skip)
		{
			// Any negative position, including the -100 used for new rows, is treated as "before
			// first", so MoveNext(0) from there lands on record 0.
			if (m_RecordNo < 0)
			{
				m_RecordNo = -1;
			}
			m_RecordNo++;
			// Skip counts extra rows passed over; for example, MoveNext(2) from record 1 goes to
			// record 4.
			m_RecordNo += Skip;
			// Validate m_RecordNo
			if (m_View != null)
			{
				if (m_RecordNo < 0 || m_RecordNo >= m_View.Count)
				{
					m_RecordNo = -1;
				}
			}
			else
			{
				m_RecordNo = -1;
			}
			UpdateRowByPosition();
		}

		/// <summary>
		/// Moves cursor to prev record.
		/// </summary>
		public void MovePrev(int Skip)
		{
			if (m_View != null)
			{
				if (m_RecordNo < 0)
				{
					m_RecordNo = -1;
				}
				if (m_RecordNo > m_View.Count)
				{
					m_RecordNo = m_View.Count;
				}
				// Skip is raised by one so MovePrev(0) moves exactly one row back. From "no
				// position", with 10 rows, MovePrev(0) lands on record 9, the last one.
				Skip++;
				if (Skip > 0 && m_RecordNo == -1)
				{
					m_RecordNo = m_View.Count;
				}
				m_RecordNo -= Skip;
				// Validate m_RecordNo
				if (m_RecordNo < 0 || m_RecordNo >= m_View.Count)
				{
					m_RecordNo = -1;
				}
			}
			else
			{
				m_RecordNo = -1;
			}
			UpdateRowByPosition();
		}

		/// <summary>
		/// Moves cursor to first record.
		/// </summary>
		public void MoveFirst()
		{
			if (m_View != null)
			{
				// UpdateRowByPosition turns this into -1 when the view is empty.
				m_RecordNo = 0;
			}
			else
			{
				m_RecordNo = -1;
			}
			UpdateRowByPosition();
		}

		/// <summary>
		/// Moves cursor to last record.
		/// </summary>
		public void MoveLast()
		{
			if (m_View != null)
			{
				// On an empty view this gives -1, which means EOF.
				m_RecordNo = m_View.Count - 1;
			}
			else
			{
				m_RecordNo = -1;
			}
			UpdateRowByPosition();
		}

		/// <summary>
		/// Moves cursor to record specified by bookmark.
		/// </summary>
		public bool MoveToBookmark(long Bookmark)
		{
			m_RecordNo = -1;
			m_CurrentRowView = null;
			if (m_View == null)
			{
				return false;
			}
			// This splits the value as the Bookmark getter packs it. Hash codes are not unique, so
			// the first row found with an equal hash near the saved position wins.
			int hash = (int) (Bookmark & 0xFFFFFFFFL);
			int recNo = (int) ((Bookmark >> 32) & 0xFFFFFFFFL);
			int i = 0;
			int count = m_View.Count;
			// This uses the same nearest-first search as UpdateCursorPos, keyed on the row hash.
			if (recNo <= 0)
			{
				for (int j = 0; j < count; j++)
				{
					if (m_View[j].Row.GetHashCode() == hash)
					{
						m_CurrentRowView = m_View[j];
						m_RecordNo = j;
						return true;
					}
				}
			}
			else
				if (recNo >= count - 1)
			{
				for (int k = count - 1; k >= 0; k--)
				{
					if (m_View[k].Row.GetHashCode() == hash)
					{
						m_CurrentRowView = m_View[k];
						m_RecordNo = k;
						return true;
					}
				}
			}
			else
			{
				for (int complexity = Math.Max(recNo, count - recNo), l = 0; l <= complexity; l++)
				{
					i = recNo - l;
					if (i >= 0 && (m_View[i].Row.GetHashCode() == hash))
					{
						m_CurrentRowView = m_View[i];
						m_RecordNo = i;
						return true;
					}
					i = recNo + l;
					if (i < count && (m_View[i].Row.GetHashCode() == hash))
					{
						m_CurrentRowView = m_View[i];
						m_RecordNo = i;
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Returns column value
		/// </summary>
		/// <param name="index">Column index (0 - firs)</param>
		/// <param name="value">Returned field value.</param>
		public void get_ColumnValue(int index, out object value)
		{
			if (m_CurrentRowView == null || m_Table == null)
			{
				value = null;
				return;
			}
			// An out-of-range index gives null, not an exception; setting a value with a bad index
			// throws instead.
			if (index < 0 || index >= m_Table.Columns.Count)
			{
				value = null;
				return;
			}
			value = m_CurrentRowView[index];
		}

		/// <summary>
		/// Sets column value
		/// </summary>
		/// <param name="index">Column index (0 - first)</param>
		/// <param name="value">Value to set.</param>
		public void set_ColumnValue(int index, object value)
		{
			if (m_CurrentRowView == null || m_Table == null)
			{
				throw new Exception("Table is not open.");
			}
			if (index < 0 || index >= m_Table.Columns.Count)
			{
				throw new ArgumentException("Column's index is invalid: " + index);
			}
			m_CurrentRowView[index] = value;
		}

		/// <summary>
		/// Checks, whether the indexed column value is null
		/// </summary>
		/// <param name="index">column index</param>
		/// <returns>True when value is null and false otherwise.</returns>
		public bool IsColumnNull(int index)
		{
			if (index < 0 || index >= m_Table.Columns.Count)
			{
				throw new ArgumentException();
			}
			if (m_CurrentRowView != null)
			{
				object value = m_CurrentRowView[index];
				// Both null and DBNull count as null. With no current row the method also returns
				// true.
				return value == null || DBNull.Value.Equals(value);
			}
			return true;
		}

		/// <summary>
		/// Adds new row
		/// </summary>
		public void AddRow()
		{
			if (m_View == null)
			{
				throw new Exception("View is not open.");
			}
			// AddNew gives a pending row that is not yet at a known position in the view; the
			// marker below records that.
			m_CurrentRowView = m_View.AddNew();
			m_RecordNo = newRowRecordNo;
		}

		/// <summary>
		/// Begins row edit.
		/// </summary>
		public void BeginEditRow()
		{
			// This throws NullReferenceException when there is no current row, unlike
			// CancelEditRow.
			m_CurrentRowView.BeginEdit();
		}

		/// <summary>
		/// Ends row edit.
		/// </summary>
		public void EndEditRow()
		{
			m_CurrentRowView.EndEdit();
		}

		/// <summary>
		/// Cancels row edit.
		/// </summary>
		public void CancelEditRow()
		{
			if (m_CurrentRowView != null)
			{
				m_CurrentRowView.CancelEdit();
			}
		}

		/// <summary>
		/// Deletes current row.
		/// </summary>
		public void DeleteRow()
		{
			if (m_CurrentRowView == null)
			{
				throw new Exception("Can not get current row.");
			}
			// The position is refreshed before deleting, because the delete removes the row from
			// the view and its index can no longer be found afterwards.
			UpdateCursorPos();
			m_CurrentRowView.Delete();
			// After the delete the following row moves into the same index and becomes current.
			// Deleting the last row leaves EOF.
			if (m_RecordNo >= 0 && m_RecordNo < m_View.Count)
			{
				m_CurrentRowView = m_View[m_RecordNo];
			}
			else
			{
				m_CurrentRowView = null;
				m_RecordNo = -1;
			}
		}

		/// <summary>
		/// Enumerators
		/// </summary>
		public void RowEnumBegin()
		{
			if (m_View != null)
			{
				// The enumerator is live over the view, so changing the view while enumerating
				// makes MoveNext throw.
				m_Enumerator = m_View.GetEnumerator();
			}
			else
			{
				m_Enumerator = null;
			}
		}

		/// <summary>
		/// Ends enumeration.
		/// </summary>
		public void RowEnumEnd()
		{
			m_Enumerator = null;
		}

		/// <summary>
		/// Restarts enumeration.
		/// </summary>
		public void RowEnumReset()
		{
			if (m_Enumerator != null)
			{
				m_Enumerator.Reset();
			}
		}

		/// <summary>
		/// Moves enumerator to the next record.
		/// </summary>
		/// <returns>Returns true when movement was succesfull and false at end of data.</returns>
		public bool RowEnumNext()
		{
			if (m_Enumerator == null)
			{
				return false;
			}
			// Enumeration does not track positions; RecordNo stays -1 and UpdateCursorPos can
			// recover it.
			m_RecordNo = -1;
			bool ret = m_Enumerator.MoveNext();
			if (ret)
			{
				m_CurrentRowView = (DataRowView) m_Enumerator.Current;
			}
			else
			{
				m_CurrentRowView = null;
			}
			return ret;
		}

		// Implementation of IDataViewProxy interface.
		/// <summary>
		/// Determine, whether data grid allow deleting data.
		/// </summary>
		public bool AllowDelete
		{
			get
			{
				return m_View.AllowDelete;
			}
			set
			{
				m_View.AllowDelete = value;
			}
		}

		/// <summary>
		/// Determine, whether data grid allow editing cells.
		/// </summary>
		public bool AllowEdit
		{
			get
			{
				return m_View.AllowEdit;
			}
			set
			{
				m_View.AllowEdit = value;
			}
		}

		/// <summary>
		/// Determine, whether data grid allow adding new rows.
		/// </summary>
		public bool AllowNew
		{
			get
			{
				return m_View.AllowNew;
			}
			set
			{
				m_View.AllowNew = value;
			}
		}

		/// <summary>
		/// Determine, whether data grid apply default sorting order.
		/// </summary>
		public bool ApplyDefaultSort
		{
			get
			{
				return m_View.ApplyDefaultSort;
			}
			set
			{
				m_View.ApplyDefaultSort = value;
			}
		}

		/// <summary>
		/// Returns or sets row filter.
		/// </summary>
		public string RowFilter
		{
			get
			{
				return m_View.RowFilter;
			}
			set
			{
				m_View.RowFilter = value;
			}
		}

		/// <summary>
		/// Returns or sets row state filter.
		/// </summary>
		public int RowStateFilter
		{
			get
			{
				return (int) m_View.RowStateFilter;
			}
			set
			{
				// The integer must be a DataViewRowState flag combination; no range check is made
				// here.
				m_View.RowStateFilter = (DataViewRowState) value;
			}
		}

		/// <summary>
		/// Returns or sets current sorting.
		/// </summary>
		public string Sort
		{
			get
			{
				return m_View.Sort;
			}
			set
			{
				m_View.Sort = value;
			}
		}

		/// <summary>
		/// Returns rows error.
		/// </summary>
		public string RowError
		{
			get
			{
				if (m_CurrentRowView == null)
				{
					return "";
				}
				return m_CurrentRowView.Row.RowError;
			}
			set
			{
				if (m_CurrentRowView == null)
				{
					throw new Exception("Current row is not available.");
				}
				m_CurrentRowView.Row.RowError = value;
			}
		}

		/// <summary>
		/// Returns row state.
		/// </summary>
		public int RowState
		{
			get
			{
				if (m_CurrentRowView == null)
				{
					return 0;
				}
				return (int) m_CurrentRowView.Row.RowState;
			}
		}

		/// <summary>
		/// Returns true when row is being edited.
		/// </summary>
		public bool RowViewIsEdit
		{
			get
			{
				if (m_CurrentRowView == null)
				{
					return false;
				}
				return m_CurrentRowView.IsEdit;
			}
		}

		/// <summary>
		/// Returns true when row is new.
		/// </summary>
		public bool RowViewIsNew
		{
			get
			{
				if (m_CurrentRowView == null)
				{
					return false;
				}
				return m_CurrentRowView.IsNew;
			}
		}

		/// <summary>
		/// Returns row versions
		/// </summary>
		public int RowVersion
		{
			get
			{
				if (m_CurrentRowView == null)
				{
					return (int) DataRowVersion.Default;
				}
				return (int) m_CurrentRowView.RowVersion;
			}
		}


		/// <summary>
		/// Locate record whose fields contain single value. Field names separated by ';'.
		/// </summary>
		/// <param name="KeyFields">Field names.</param>
		/// <param name="Value">Value(s)</param>
		/// <param name="CaseSensitive">Determins, whether search will be case sensitive.</param>
		/// <param name="PartialKey">Determins, whether value might match only part of field value.</param>
		/// <param name="FromBeginning">Determins, whether search will start from beginning (false will start search from current position).</param>
		/// <returns>True when value is found otherwise false.</returns>
		public bool Locate(string KeyFields, object Value, bool CaseSensitive, bool PartialKey, bool FromBeginning)
		{
			// Throws NullReferenceException for a null Value. An array is taken as one value per
			// key field.
			if (Value.GetType().IsArray)
			{
				return LocateValues(KeyFields, (object[]) Value, CaseSensitive, PartialKey, FromBeginning);
			}
			return LocateValues(KeyFields, new object[] {Value}, CaseSensitive, PartialKey, FromBeginning);
		}

		/// <summary>
		/// Locate record whose fields contain specified values. Field names separated by ';'.
		/// </summary>
		/// <param name="KeyFields">Field names.</param>
		/// <param name="Values">Values</param>
		/// <param name="CaseSensitive">Determins, whether search will be case sensitive.</param>
		/// <param name="PartialKey">Determins, whether value might match only part of field value.</param>
		/// <param name="FromBeginning">Determins, whether search will start from beginning (false will start search from current position).</param>
		/// <returns>True when all values are found otherwise false.</returns>
		public bool LocateValues(string KeyFields, object[] Values, bool CaseSensitive, bool PartialKey, bool FromBeginning)
		{
			// Empty entries are kept, so "a;;b" asks for a column named by the empty string and
			// fails the lookup below.
			string[] fields = KeyFields.Split(new char[] {';'});
			if (fields.Length != Values.Length)
			{
				throw new ArgumentException("Columns count is not equal values count.");
			}
			// This is only reached when both lists are empty.
			if (fields.Length == 0)
			{
				return false;
			}
			int[] indexes = new int[fields.Length];
			for (int i = 0; i < fields.Length; i++)
			{
				DataColumn col = m_Table.Columns[fields[i]];
				if (col == null)
				{
					throw new ArgumentException("Column " + fields[i] + " does not exists.");
				}
				indexes[i] = col.Ordinal;
			}
			int recNo = 0;
			if (!FromBeginning)
			{
				UpdateCursorPos();
				// With no current row, UpdateCursorPos sets -1, so the search starts at row 0.
				recNo = m_RecordNo + 1;
			}
			if (!CaseSensitive)
			{
				for (int i = 0; i < Values.Length; i++)
				{
					if (Values[i] is string)
					{
						// The caller's array is lowercased in place, so the caller sees the
						// changed values afterwards.
						Values[i] = ((string) Values[i]).ToLower();
					}
				}
			}
			while (recNo < m_View.Count)
			{
				DataRowView row = m_View[recNo];
				bool found = true;
				for (int i = 0; i < Values.Length; i++)
				{
					object val = row[indexes[i]];
					if (val is string)
					{
						string s = (string) val;
						if (!CaseSensitive)
						{
							s = s.ToLower();
						}
						if (PartialKey)
						{
							// PartialKey only works on string columns; a non-string search value
							// there throws InvalidCastException.
							found &= s.StartsWith((string) Values[i]);
						}
						else
						{
							found &= s.CompareTo(Values[i]) == 0;
						}
					}
					else
					{
						// Non-string columns use exact equality even when PartialKey is set, so a
						// boxed int will not match a long.
						found &= object.Equals(Values[i], val);
					}
					if (!found)
					{
						break;
					}
				}
				if (found)
				{
					RecordNo = recNo;
					return true;
				}
				recNo++;
			}
			return false;
		}

		/// <summary>
		/// Seeks a row, which key field value is equal to key.
		/// </summary>
		/// <param name="Key">Key value to seek.</param>
		/// <returns>True when row was found otherwise false.</returns>
		public bool Seek(object Key)
		{
			return SeekValues(new object[] {Key});
		}

		/// <summary>
		/// Seeks a row, which key fields value are equal to keys.
		/// </summary>
		/// <param name="Keys">Key values to seek.</param>
		/// <returns>True when row was found otherwise false.</returns>
		public bool SeekValues(object[] Keys)
		{
			// Find needs the view's Sort to name the key columns in the same order as Keys; it
			// returns -1 when nothing matches.
			int recNo = m_View.Find(Keys);
			if (recNo >= 0)
			{
				RecordNo = recNo;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Internal event handler.
		/// </summary>
		private void DoListChanged(object sender, ListChangedEventArgs e)
		{
			if (m_EventHandler != null)
			{
				m_EventHandler.ListChanged((int) e.ListChangedType, e.OldIndex, e.NewIndex);
			}
		}

		/// <summary>
		/// Used for uknown record no.
		/// </summary>
		static int newRowRecordNo = -100;

		private DataTable m_Table = null;
		private DataView m_View = null;
		private bool m_SharedView = false;
		private DataRowView m_CurrentRowView = null;
		private int m_RecordNo = -1;
		private IDataViewEvents m_EventHandler = null;
		private ListChangedEventHandler m_OnListChanged = null;

		private System.Collections.IEnumerator m_Enumerator = null;

	}

}
