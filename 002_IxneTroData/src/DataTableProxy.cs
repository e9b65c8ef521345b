/*
 * Wraps a System.Data DataTable behind object-typed and int-typed members and adds a single-row
 * cursor over its row collection. The cursor is the pair m_CurrentRow and m_RecordNo. The move
 * methods set the index, and UpdateRowByPosition maps that index to a row. Setters that pick a row
 * directly leave the index at -1 until UpdateCursorPos or MoveToBookmark finds the row again. New
 * rows are staged by AddRow and join the table only in EndEditRow. Table, column, row and
 * collection events are forwarded to one IDataTableEvents handler, while schema members pass
 * through to the table or return new column and constraint proxies.
 */
using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Collections;

namespace IxneTro.Data
{
	/// <summary>
	/// The fixed Guid gives the class a stable COM identity. Each instance holds one DataTable plus
	/// the cursor state declared at the end of the class.
	/// </summary>
	[Guid("2FF7C4C1-E7E2-429E-82E8-669772765909")]
	public class DataTableProxy : MarshalByRefObject, IDataTableProxy, IDataNavigator
	{
		/// <summary>
		/// The argument is cast straight to DataTable, so any other type throws
		/// InvalidCastException. The cursor starts with no current row and record number -1.
		/// </summary>
		public DataTableProxy(object table)
		{
			m_Table = (DataTable)table;
		}

		/// <summary>
		/// The table is looked up by name in the given DataSet. An unknown name throws
		/// ArgumentException, so a proxy built this way never starts with a null table.
		/// </summary>
		public DataTableProxy(object ADataSet, System.String ATableName)
		{
			m_Table = null;
			DataSet DS = (DataSet)ADataSet;
			if (DS.Tables.Contains(ATableName))
				m_Table = DS.Tables[ATableName];
			else
				throw new ArgumentException("DataSet does not contain table " + ATableName);

			return;
		}

		/// <summary>
		/// Clearing EventHandler first goes through its setter, which unhooks every cached delegate
		/// from the table before the table itself is disposed.
		/// </summary>
		~DataTableProxy()
		{
			this.EventHandler = null;
			if (m_Table != null)
				m_Table.Dispose();
		}

		
		public Object Table
		{
			get { return m_Table; }
		}

		/// <summary>
		/// Assigning a row directly makes its position unknown, so the record number is reset to
		/// -1. UpdateCursorPos, or a full scan in MoveToBookmark, recovers the position later.
		/// </summary>
		public Object CurrentRow
		{
			get { return m_CurrentRow; }
			set { m_CurrentRow = (DataRow)value; m_RecordNo = -1; }
		}

		/// <summary>
		/// The delegates are created once, cached in fields and reused. The same instances are
		/// later removed, because removing a freshly created delegate would not detach the one that
		/// was added.
		/// </summary>
		public IDataTableEvents EventHandler
		{
			get { return m_EventHandler; }
			set
			{
				// Assigning the handler that is already set returns early, which keeps the table
				// from receiving a second subscription.
				if (m_EventHandler == value)
					return;

				// The old subscriptions are detached before the new handler is stored, so at most
				// one set of delegates is attached at any time. Assigning null only detaches them.
				if (m_EventHandler != null)
				{
					if (m_OnColumnChanging != null) m_Table.ColumnChanging -= m_OnColumnChanging;
					if (m_OnColumnChanged != null) m_Table.ColumnChanged -= m_OnColumnChanged;
					if (m_OnRowChanging != null) m_Table.RowChanging -= m_OnRowChanging;
					if (m_OnRowChanged != null) m_Table.RowChanged -= m_OnRowChanged;
					
					if (m_OnRowDeleting != null) m_Table.RowDeleting -= m_OnRowDeleting;
					if (m_OnRowDeleted != null) m_Table.RowDeleted -= m_OnRowDeleted;

					if (m_OnColumnsChanged != null) m_Table.Columns.CollectionChanged -= m_OnColumnsChanged;
					if (m_OnConstraintsChanged != null) m_Table.Constraints.CollectionChanged -= m_OnConstraintsChanged;
					if (m_OnChildRelationsChanged != null) m_Table.ChildRelations.CollectionChanged -= m_OnChildRelationsChanged;
					if (m_OnParentRelationsChanged != null) m_Table.ParentRelations.CollectionChanged -= m_OnParentRelationsChanged;
				}

				m_EventHandler = value;

				// The table, its Columns, Constraints, ChildRelations and ParentRelations
				// collections all get a subscription, ten events in total.
				if (m_EventHandler != null)
				{
					if (m_OnColumnChanging == null) m_OnColumnChanging = new DataColumnChangeEventHandler(DoColumnChanging);
					m_Table.ColumnChanging += m_OnColumnChanging;
					
					if (m_OnColumnChanged == null) m_OnColumnChanged = new DataColumnChangeEventHandler(DoColumnChanged);
					m_Table.ColumnChanged += m_OnColumnChanged;
					
					if (m_OnRowChanging == null) m_OnRowChanging = new DataRowChangeEventHandler(DoRowChanging);
					m_Table.RowChanging += m_OnRowChanging;
					
					if (m_OnRowChanged == null) m_OnRowChanged = new DataRowChangeEventHandler(DoRowChanged);
					m_Table.RowChanged += m_OnRowChanged;
					
					if (m_OnRowDeleting == null) m_OnRowDeleting = new DataRowChangeEventHandler(DoRowDeleting);
					m_Table.RowDeleting += m_OnRowDeleting;
					
					if (m_OnRowDeleted == null) m_OnRowDeleted = new DataRowChangeEventHandler(DoRowDeleted);
					m_Table.RowDeleted += m_OnRowDeleted;

					if (m_OnColumnsChanged == null) m_OnColumnsChanged = new System.ComponentModel.CollectionChangeEventHandler(DoColumnsChanged);
					m_Table.Columns.CollectionChanged += m_OnColumnsChanged;
					if (m_OnConstraintsChanged == null) m_OnConstraintsChanged = new System.ComponentModel.CollectionChangeEventHandler(DoConstraintsChanged);
					m_Table.Constraints.CollectionChanged += m_OnConstraintsChanged;
					if (m_OnChildRelationsChanged == null) m_OnChildRelationsChanged = new System.ComponentModel.CollectionChangeEventHandler(DoChildRelationsChanged);
					m_Table.ChildRelations.CollectionChanged += m_OnChildRelationsChanged;
					if (m_OnParentRelationsChanged == null) m_OnParentRelationsChanged = new System.ComponentModel.CollectionChangeEventHandler(DoParentRelationsChanged);
					m_Table.ParentRelations.CollectionChanged += m_OnParentRelationsChanged;
				}
			}
		}

		/// <summary>
		/// With no table, the getter yields an empty string and the setter does nothing.
		/// </summary>
		public System.String TableName
		{
			get { if (m_Table == null) return ""; else return m_Table.TableName; }
			set { if (m_Table != null) m_Table.TableName = value; }
		}

		public int ColumnCount
		{
			get { if (m_Table != null) return m_Table.Columns.Count; else return 0; }
		}

		/// <summary>
		/// An unknown name makes the indexer return null, so the result is false.
		/// </summary>
		public bool ColumnExists(System.String ColumnName)
		{
			return (m_Table.Columns[ColumnName] != null);
		}

		/// <summary>
		/// An index that is out of range, or a missing table, yields null rather than an exception.
		/// Each call returns a new DataColumnProxy around the same DataColumn.
		/// </summary>
		public IDataColumnProxy get_Column(int index)
		{
			if (m_Table == null)
				return null;
			if (index < 0 || index >= m_Table.Columns.Count)
				return null;

			return new DataColumnProxy(m_Table.Columns[index]);
		}

		public IDataColumnProxy get_ColumnByName(System.String ColumnName)
		{
			if (m_Table == null)
				return null;

			DataColumn TmpCol = m_Table.Columns[ColumnName];
			if (TmpCol == null)
				return null;

			return new DataColumnProxy(TmpCol);
		}

		/// <summary>
		/// The data type comes from Utils.GetTypeFromTypeCode. AddColumn2 resolves it instead by
		/// Type.GetType on an assembly-qualified or system type name.
		/// </summary>
		public IDataColumnProxy AddColumn(System.String ColumnName, int TypeCode)
		{
			DataColumn column = new DataColumn(ColumnName, Utils.GetTypeFromTypeCode(TypeCode));
			m_Table.Columns.Add(column);
			return new DataColumnProxy(column);
		}

		public IDataColumnProxy AddColumn2(System.String ColumnName, System.String TypeName)
		{
			DataColumn column = new DataColumn(ColumnName, System.Type.GetType(TypeName));
			m_Table.Columns.Add(column);
			return new DataColumnProxy(column);
		}

		/// <summary>
		/// The column's value is computed from Expression by the DataTable, using the usual
		/// DataColumn expression syntax.
		/// </summary>
		public IDataColumnProxy AddCalculatedColumn(System.String ColumnName, int TypeCode, System.String Expression)
		{
			DataColumn column = new DataColumn(ColumnName, Utils.GetTypeFromTypeCode(TypeCode), Expression);
			m_Table.Columns.Add(column);
			return new DataColumnProxy(column);
		}

		public IDataColumnProxy AddCalculatedColumn2(System.String ColumnName, System.String TypeName, System.String Expression)
		{
			DataColumn column = new DataColumn(ColumnName, System.Type.GetType(TypeName), Expression);
			m_Table.Columns.Add(column);
			return new DataColumnProxy(column);
		}

		public bool CanRemoveColumn(Object Column)
		{
			return m_Table.Columns.CanRemove((DataColumn)Column);
		}

		/// <summary>
		/// An unknown name returns false here, whereas RemoveColumnByName throws ArgumentException
		/// for the same input.
		/// </summary>
		public bool CanRemoveColumnByName(System.String ColumnName)
		{
			DataColumn TmpCol = m_Table.Columns[ColumnName];
			return ((TmpCol != null) && m_Table.Columns.CanRemove(TmpCol));
		}

		public void RemoveColumn(Object Column)
		{
			m_Table.Columns.Remove((DataColumn)Column);
		}

		public void RemoveColumnByName(System.String ColumnName)
		{
			DataColumn TmpCol = m_Table.Columns[ColumnName];
			if (TmpCol == null)
				throw new ArgumentException("Column \"" + ColumnName + "\" does not exists.");
			m_Table.Columns.Remove(TmpCol);
		}


		public int RecordCount
		{
			get { return m_Table.Rows.Count; }
		}

		/// <summary>
		/// Marker record number for a row made by AddRow that has not been added yet. It is
		/// negative, so the moves and Locate treat it as lying before the first row.
		/// </summary>
		private static int newRowRecordNo = -100;
		/// <summary>
		/// Turns m_RecordNo into m_CurrentRow. Any index outside 0..Rows.Count-1 collapses to -1
		/// with no current row, which EOF reports as true.
		/// </summary>
		private void UpdateRowByPosition()
		{
			m_CurrentRow = null;
			if (m_Table == null)
			{
				m_RecordNo = -1;
				return;
			}
			if (m_RecordNo < 0 || m_RecordNo >= m_Table.Rows.Count)
				m_RecordNo = -1;
			if (m_RecordNo >= 0)
				m_CurrentRow = m_Table.Rows[m_RecordNo];
		}

		/// <summary>
		/// Setting the value moves the cursor. For example, with 3 rows, setting 5 leaves -1 and
		/// EOF.
		/// </summary>
		public int RecordNo
		{
			get { return m_RecordNo; }
			set { m_RecordNo = value; UpdateRowByPosition(); }
		}

		/// <summary>
		/// Packs the record number into the upper 32 bits and adds the row's hash code. For
		/// example, record 5 with hash 1234 gives 5 * 4294967296 + 1234 = 21474837714. A row
		/// without a known position (-1) gives upper bits of all ones, which MoveToBookmark reads
		/// back as -1 and handles with a full scan.
		/// </summary>
		public System.Int64 Bookmark
		{
			get
			{
				if (this.m_CurrentRow != null)
					return (this.m_CurrentRow.GetHashCode() + ((Int64)this.m_RecordNo << 32));
				else
					return 0;
			}
			set { MoveToBookmark(value); }
		}

		public bool EOF
		{
			get { return m_CurrentRow == null; }
		}

		/// <summary>
		/// Finds the current row's index again after rows were added or removed, by comparing rows
		/// with Equals. If the row is not found, the old record number is left unchanged.
		/// </summary>
		public void UpdateCursorPos()
		{
			if (this.m_CurrentRow == null || m_Table == null)
			{
				this.m_RecordNo = -1;
				return;
			}

			int LastPos = m_RecordNo;
			int CheckPos = 0;
			DataRowCollection Rows = m_Table.Rows;
			int RowsCount = Rows.Count;
			int i;
			if (LastPos <= 0)
			{
				// It is first record or we don't know the record position, search the full table
				for (i = 0; i < RowsCount; i++)
					if (Rows[i].Equals(this.m_CurrentRow))
					{
						this.m_RecordNo = i;
						return;
					}
			}
			else
			{
				// A position at or past the last row is searched from the end, since the row most
				// likely sits near there.
				if (LastPos >= RowsCount - 1)
				{
					// It is last record, search the full table, the order is reverse
					for (i = RowsCount - 1; i >= 0; i--)
						if (Rows[i].Equals(this.m_CurrentRow))
						{
							this.m_RecordNo = i;
							return;
						}
				}
				else
				{
					// The position is defined, start the search from this point
					int MaxIt = Math.Max(LastPos, RowsCount - LastPos);
					for (i = 0; i <= MaxIt; i++)
					{
						CheckPos = LastPos - i;
						if (CheckPos >= 0 && Rows[CheckPos].Equals(this.m_CurrentRow))
						{
							this.m_RecordNo = CheckPos;
							return;
						}

						CheckPos = LastPos + i;
						if (CheckPos < RowsCount && Rows[CheckPos].Equals(this.m_CurrentRow))
						{
							this.m_RecordNo = CheckPos;
							return;
						}
					}
				}
			}

			//Not found....
		}

		/// <summary>
		/// Places the cursor before the first row, so the next MoveNext(0) lands on row 0 and the
		/// next MovePrev(0) lands on the last row.
		/// </summary>
		public void RestartPosition()
		{
			this.m_CurrentRow = null;
			this.m_RecordNo = -1;
		}

		/// <summary>
		/// Skip counts the extra rows passed over beyond the next one. For example, from record 0
		/// with Skip 2 the cursor lands on record 3. Starting from -1 with Skip 0 it lands on
		/// record 0, and running past the end leaves -1 and EOF.
		/// </summary>
		public void MoveNext(int Skip)
		{
			//-100 is usually set when a new row is posted. After the next is needed to contine
			//from the first element of the table
			if (m_RecordNo < 0)
				m_RecordNo = -1;
			m_RecordNo++;
			m_RecordNo += Skip;
			if (m_Table != null)
			{
				if (m_RecordNo < 0 || m_RecordNo >= m_Table.Rows.Count)
					m_RecordNo = -1;
			}
			else
				m_RecordNo = -1;

			UpdateRowByPosition();
		}

		/// <summary>
		/// Skip is incremented so that 0 means one row back. From -1, meaning no position, the
		/// count restarts at Rows.Count. With 10 rows and Skip 0 that gives 10 - 1 = 9, the last
		/// row. From record 0 the result is -1, which is EOF.
		/// </summary>
		public void MovePrev(int Skip)
		{
			if (m_Table != null)
			{
				if (m_RecordNo < 0)
					m_RecordNo = -1;
				if (m_RecordNo > m_Table.Rows.Count)
					m_RecordNo = m_Table.Rows.Count;

				Skip++;
				if (Skip > 0 && m_RecordNo == -1)
					m_RecordNo = m_Table.Rows.Count;

				m_RecordNo -= Skip;
				if (m_RecordNo < 0 || m_RecordNo >= m_Table.Rows.Count)
					m_RecordNo = -1;
			}
			else
				m_RecordNo = -1;
			UpdateRowByPosition();
		}

		/// <summary>
		/// On an empty table, record 0 is out of range, so UpdateRowByPosition leaves -1 and EOF.
		/// MoveLast behaves the same way with Count - 1 = -1.
		/// </summary>
		public void MoveFirst()
		{
			if (m_Table != null)
				m_RecordNo = 0;
			else
				m_RecordNo = -1;
			UpdateRowByPosition();
		}

		public void MoveLast()
		{
			if (m_Table != null)
				m_RecordNo = m_Table.Rows.Count - 1;
			else
				m_RecordNo = -1;
			UpdateRowByPosition();
		}

		/// <summary>
		/// Splits a value made by the Bookmark getter into the row hash (low 32 bits) and the last
		/// known position (high 32 bits). The search around that position follows the same pattern
		/// as UpdateCursorPos, but it matches by hash code. The cursor is cleared first, so a
		/// failed lookup leaves no current row and returns false.
		/// </summary>
		public bool MoveToBookmark(Int64 Bookmark)
		{
			m_RecordNo = -1;
			this.m_CurrentRow = null;

			if (m_Table == null)
				return false;

			int RowsHashCode = (int)(Bookmark & 0x00000000FFFFFFFF);
			int LastPos = (int)((Bookmark >> 32) & 0x00000000FFFFFFFF);

			int CheckPos = 0;

			DataRowCollection Rows = m_Table.Rows;
			int RowsCount = Rows.Count;
			int i;
			if (LastPos <= 0)
			{
				// First record or position is not defined, search in all table
				for (i = 0; i < RowsCount; i++)
					if (Rows[i].GetHashCode() == RowsHashCode)
					{
						this.m_CurrentRow = Rows[i];
						this.m_RecordNo = i;
						return true;
					}
			}
			else
			{
				if (LastPos >= RowsCount - 1)
				{
					// search table in reverse order, because it is last record
					for (i = RowsCount - 1; i >= 0; i--)
						if (Rows[i].GetHashCode() == RowsHashCode)
						{
							this.m_CurrentRow = Rows[i];
							this.m_RecordNo = i;
							return true;
						}
				}
				else
				{
					int MaxIt = Math.Max(LastPos, RowsCount - LastPos);
					for (i = 0; i <= MaxIt; i++)
					{
						CheckPos = LastPos - i;
						if (CheckPos >= 0 && Rows[CheckPos].GetHashCode() == RowsHashCode)
						{
							this.m_CurrentRow = Rows[CheckPos];
							this.m_RecordNo = CheckPos;
							return true;
						}

						CheckPos = LastPos + i;
						if (CheckPos < RowsCount && Rows[CheckPos].GetHashCode() == RowsHashCode)
						{
							this.m_CurrentRow = Rows[CheckPos];
							this.m_RecordNo = CheckPos;
							return true;
						}
					}
				}
			}

			// Not found
			return false;
		}

		/// <summary>
		/// A missing row, a missing table or a bad index all yield null instead of an exception,
		/// unlike set_ColumnValue, which throws in the same cases.
		/// </summary>
		public void get_ColumnValue(int index, out Object value)
		{
			if (this.m_CurrentRow == null || m_Table == null)
			{
				value = null;
				return;
			}
			if (index < 0 || index >= m_Table.Columns.Count)
			{
				value = null;
				return;
			}

			value = this.m_CurrentRow[index];
		}

		public void set_ColumnValue(int index, Object value)
		{
			if (this.m_CurrentRow == null || m_Table == null)
				throw new Exception("Table is not open.");
			if (index < 0 || index >= m_Table.Columns.Count)
				throw new ArgumentException("Column's index is invalid: " + index.ToString());

			// Writing through the DataRow indexer raises ColumnChanging and ColumnChanged. A
			// forwarded handler can replace the value that gets stored.
			this.m_CurrentRow[index] = value;
			return;
		}

		/// <summary>
		/// A bad index throws even when there is no current row. Without a row, the column counts
		/// as null, and both a null value and DBNull count as null.
		/// </summary>
		public bool IsColumnNull(int index)
		{
			if (index < 0 || index >= m_Table.Columns.Count)
				throw new ArgumentException();
			if (this.m_CurrentRow != null)
			{
				object value = this.m_CurrentRow[index];
				return (value == null || DBNull.Value.Equals(value));
			}
			else
				return true;
		}

		public System.String PrimaryKey
		{
			// Utils converts between the table's key columns and a single string, in both
			// directions.
			get { if (m_Table != null) return Utils.ColumnsToString(m_Table.PrimaryKey); else return ""; }
			set
			{
				if (m_Table == null)
					throw new Exception("Table is not open.");
				m_Table.PrimaryKey = Utils.StringToColumns(m_Table, value);
			}
		}

		/// <summary>
		/// The new row is detached and not yet part of Rows. The marker record number is what lets
		/// EndEditRow recognise it.
		/// </summary>
		public void AddRow()
		{
			if (m_Table == null)
				throw new Exception("Table is not open.");

			m_CurrentRow = m_Table.NewRow();
			m_RecordNo = newRowRecordNo;
		}

		public void BeginEditRow()
		{
			//Do nothing;
		}

		/// <summary>
		/// Only a pending new row is acted on. It is appended, and the cursor is set to its index,
		/// the last one. For an existing row, edits were already written directly through
		/// set_ColumnValue.
		/// </summary>
		public void EndEditRow()
		{
			if (m_CurrentRow != null && m_RecordNo == newRowRecordNo)
			{
				m_Table.Rows.Add(m_CurrentRow);
				m_RecordNo = m_Table.Rows.Count - 1;
			}
		}

		/// <summary>
		/// A pending new row stays current but is never added unless EndEditRow runs. The next move
		/// replaces it.
		/// </summary>
		public void CancelEditRow()
		{
			//Do nothing here, user should use RejectChanges or RejectChanges.
		}

		/// <summary>
		/// The position is re-synced before removal, because rows can shift after the cursor was
		/// set.
		/// </summary>
		public void DeleteRow()
		{
			if (m_CurrentRow == null)
				throw new Exception("Can not get current row.");

			UpdateCursorPos();
			m_Table.Rows.Remove(m_CurrentRow);

			//Move to next record
			if (m_RecordNo < m_Table.Rows.Count)
				m_CurrentRow = m_Table.Rows[m_RecordNo];
			else
			{
				m_CurrentRow = null;
				m_RecordNo = -1;
			}
		}

		/// <summary>
		/// The enumerator runs separately from the index cursor. Only RowEnumNext moves the current
		/// row through it.
		/// </summary>
		public void RowEnumBegin()
		{
			if (m_Table != null)
				m_Enumerator = m_Table.Rows.GetEnumerator();
			else
				m_Enumerator = null;
		}

		public void RowEnumEnd()
		{
			m_Enumerator = null;
		}

		public void RowEnumReset()
		{
			if (m_Enumerator != null)
				m_Enumerator.Reset();
		}

		public bool RowEnumNext()
		{
			if (m_Enumerator == null)
				return false;

			// The enumerator does not report an index, so the record number becomes unknown. Call
			// UpdateCursorPos if the position is needed.
			this.m_RecordNo = -1;
			bool CanMove = m_Enumerator.MoveNext();
			if (CanMove)
				m_CurrentRow = (DataRow)m_Enumerator.Current;
			else
				m_CurrentRow = null;

			return CanMove;
		}



		/// <summary>
		/// DataTable Proxy
		/// </summary>
		public bool HasErrors
		{
			get { return m_Table.HasErrors; }
		}

		public bool CaseSensitive
		{
			get { return m_Table.CaseSensitive; }
			set { m_Table.CaseSensitive = value; }
		}

		public System.String DisplayExpression
		{
			get { return m_Table.DisplayExpression; }
			set { m_Table.DisplayExpression = value; }
		}

		/// <summary>
		/// The locale is exchanged by culture name. The setter builds a CultureInfo from that name
		/// and throws for a name it does not know.
		/// </summary>
		public System.String Locale
		{
			get { return m_Table.Locale.Name; }
			set { m_Table.Locale = new System.Globalization.CultureInfo(value); }
		}

		public int MinimumCapacity
		{
			get { return m_Table.MinimumCapacity; }
			set { m_Table.MinimumCapacity = value; }
		}

		public System.String Namespace
		{
			get { return m_Table.Namespace; }
			set { m_Table.Namespace = value; }
		}

		public System.String Prefix
		{
			get { return m_Table.Prefix; }
			set { m_Table.Prefix = value; }
		}

		public void Clear()
		{
			m_Table.Clear();
		}

		/// <summary>
		/// Clone copies only the schema, whereas Copy copies both schema and rows. Each returns a
		/// new proxy with its own cursor and no event handler.
		/// </summary>
		public IDataTableProxy Clone()
		{
			return new DataTableProxy(m_Table.Clone());
		}

		public IDataTableProxy Copy()
		{
			return new DataTableProxy(m_Table.Copy());
		}

		/// <summary>
		/// DataTable.GetChanges returns null when no rows changed, so this method returns null
		/// instead of an empty proxy.
		/// </summary>
		public IDataTableProxy GetChanges()
		{
			DataTable changes = m_Table.GetChanges();
			return changes == null ? null : new DataTableProxy(changes);
		}

		public System.Object Compute(System.String expression, System.String filter)
		{
			return m_Table.Compute(expression, filter);
		}

		public void AcceptChanges()
		{
			m_Table.AcceptChanges();
		}

		public void RejectChanges()
		{
			m_Table.RejectChanges();
		}

		public System.Object get_ExtendedProperty(System.Object Key)
		{
			return m_Table.ExtendedProperties[Key];
		}

		public void set_ExtendedProperty(System.Object Key, System.Object Value)
		{
			m_Table.ExtendedProperties[Key] = Value;
		}

		public System.String RowError
		{
			get { if (m_CurrentRow != null) return m_CurrentRow.RowError; else return ""; }
			set { if (m_CurrentRow != null) m_CurrentRow.RowError = value; else throw new Exception("Current row is not available."); }
		}

		/// <summary>
		/// Returns the DataRowState flag value as an int. 0 matches no DataRowState member, so it
		/// stands for no current row.
		/// </summary>
		public int RowState
		{
			get { if (m_CurrentRow != null) return (int)m_CurrentRow.RowState; else return 0; }
		}

		public int ConstraintCount
		{
			get { return m_Table.Constraints.Count; }
		}

		/// <summary>
		/// The constraint is wrapped in the proxy that matches its runtime type, with
		/// ConstraintProxy as the fallback.
		/// </summary>
		public IConstraintProxy get_Constraint(int index)
		{
			Constraint Item = m_Table.Constraints[index];
			if (Item is ForeignKeyConstraint)
				return new ForeignKeyConstraintProxy((ForeignKeyConstraint)Item);
			else if (Item is UniqueConstraint)
				return new UniqueConstraintProxy((UniqueConstraint)Item);
			else
				return new ConstraintProxy(Item);
		}

		public IConstraintProxy get_ConstraintByName(System.String Name)
		{
			Constraint Item = m_Table.Constraints[Name];
			if (Item is ForeignKeyConstraint)
				return new ForeignKeyConstraintProxy((ForeignKeyConstraint)Item);
			else if (Item is UniqueConstraint)
				return new UniqueConstraintProxy((UniqueConstraint)Item);
			else
				return new ConstraintProxy(Item);
		}

		public IUniqueConstraintProxy AddUniqueConstraint(System.String Name, System.String columnNames, bool isPrimaryKey)
		{
			UniqueConstraint Item = new UniqueConstraint(Name, Utils.StringToColumns(m_Table, columnNames), isPrimaryKey);
			m_Table.Constraints.Add(Item);
			return new UniqueConstraintProxy(Item);
		}

		/// <summary>
		/// The parent table is found by name in the same DataSet as this table. The three ints are
		/// cast to AcceptRejectRule and Rule, so they must use those enums' numeric values.
		/// </summary>
		public IForeignKeyConstraintProxy AddForeignKeyConstraint(System.String Name, System.String parentTableName, System.String parentColumnNames,
			System.String childColumnNames, System.Int32 acceptRejectRule, System.Int32 deleteRule, System.Int32 updateRule)
		{
			ForeignKeyConstraint Item = new ForeignKeyConstraint(Name, Utils.StringToColumns(m_Table.DataSet.Tables[parentTableName], parentColumnNames), Utils.StringToColumns(m_Table, childColumnNames));
			Item.AcceptRejectRule = (AcceptRejectRule)acceptRejectRule; Item.DeleteRule = (Rule)deleteRule; Item.UpdateRule = (Rule)updateRule;
			m_Table.Constraints.Add(Item);
			return new ForeignKeyConstraintProxy(Item);
		}

		public bool CanRemoveConstraint(System.Object Constraint)
		{
			return m_Table.Constraints.CanRemove((Constraint)Constraint);
		}

		public bool CanRemoveConstraintByName(System.String Name)
		{
			Constraint TmpConst = m_Table.Constraints[Name];
			if (TmpConst == null)
				return false;
			return CanRemoveConstraint(TmpConst);
		}

		public void RemoveConstraint(System.Object Constraint)
		{
			m_Table.Constraints.Remove((Constraint)Constraint);
		}

		/// <summary>
		/// An unknown name is ignored silently, unlike RemoveColumnByName.
		/// </summary>
		public void RemoveConstraintByName(System.String Name)
		{
			Constraint TmpConst = m_Table.Constraints[Name];
			if (TmpConst != null)
				RemoveConstraint(TmpConst);
		}

		public bool Locate(System.String KeyFields, System.Object Value, bool CaseSensitive, bool PartialKey, bool FromBeginning)
		{
			// An array value is treated as one value per key field, and a single value is wrapped
			// in a one-element array.
			if (Value.GetType().IsArray)
				return LocateValues(KeyFields, (object[])Value, CaseSensitive, PartialKey, FromBeginning);
			else
				return LocateValues(KeyFields, new object[] { Value }, CaseSensitive, PartialKey, FromBeginning);
		}

		public bool LocateValues(System.String KeyFields, object[] Values, bool CaseSensitive, bool PartialKey, bool FromBeginning)
		{
			// Key fields are separated by ';', and their count must equal the number of values.
			// Column ordinals are resolved once before the scan, and an unknown column throws.
			string[] ArrKeyFields = KeyFields.Split(';');
			if (ArrKeyFields.Length != Values.Length)
				throw new ArgumentException("Columns count is not equal values count.");

			if (ArrKeyFields.Length == 0)
				return false;

			int[] OrdinalArray = new int[ArrKeyFields.Length];
			for (int i = 0; i < ArrKeyFields.Length; i++)
			{
				DataColumn TmpCol = m_Table.Columns[ArrKeyFields[i]];
				if (TmpCol == null)
					throw new ArgumentException("Column " + ArrKeyFields[i] + " does not exists.");
				OrdinalArray[i] = TmpCol.Ordinal;
			}

			int StartRecord = 0;
			if (!FromBeginning)
			{
				// The position is re-synced first, so that the search starts just after the
				// current row even if rows moved.
				UpdateCursorPos();
				// A pending new row keeps the marker newRowRecordNo, which counts as before the first row.
				StartRecord = Math.Max(m_RecordNo + 1, 0);
			}

			//Is the search case-insensitive ?
			if (!CaseSensitive)
			{
				// String search values are lower-cased in place, so the caller's array comes back
				// altered.
				for (int i = 0; i < Values.Length; i++)
				{
					if (Values[i] is string)
						Values[i] = ((string)Values[i]).ToLower();
				}
			}

			DataRow TmpRow;
			DataRowCollection Rows = m_Table.Rows;
			bool Equals;
			// A row matches when every key matches. Strings use a prefix test with PartialKey,
			// otherwise a culture-aware CompareTo. Other values use object.Equals. For example,
			// with case-insensitive partial search, values {"ab", 7} match a row holding "Abc" and
			// 7.
			for (int i = StartRecord; i < Rows.Count; i++)
			{
				TmpRow = Rows[i];
				Equals = true;

				for (int j = 0; j < Values.Length; j++)
				{
					object TmpObj = TmpRow[OrdinalArray[j]];
					if (TmpObj is string)
					{
						string TmpValue = (string)TmpObj;
						if (!CaseSensitive)
							TmpValue = TmpValue.ToLower();
						if (PartialKey)
							Equals = Equals && (TmpValue.StartsWith((string)Values[j]));
						else
							Equals = Equals && (TmpValue.CompareTo(Values[j]) == 0);
					}
					else
						Equals = Equals && object.Equals(Values[j], TmpObj);

					if (!Equals)
						break;
				}
				if (Equals == true)
				{
					// Moving through the RecordNo setter also sets the current row.
					RecordNo = i;
					return true;
				}
			}
			return false;
		}

		#region DataTable event handlers

		/// <summary>
		/// ProposedValue is passed by ref and written back, so the handler can change the value
		/// before the DataTable stores it.
		/// </summary>
		private void DoColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				object ProposedValue = e.ProposedValue;
				m_EventHandler.ColumnChanging(e.Column.ColumnName, ref ProposedValue, e.Row);
				e.ProposedValue = ProposedValue;
			}
		}

		private void DoColumnChanged(object sender, DataColumnChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				object ProposedValue = e.ProposedValue;
				m_EventHandler.ColumnChanged(e.Column.ColumnName, ref ProposedValue, e.Row);
				e.ProposedValue = ProposedValue;
			}
		}

		/// <summary>
		/// The DataRowAction flag is passed as its int value together with the DataRow itself.
		/// </summary>
		private void DoRowChanging(object sender, DataRowChangeEventArgs e)
		{
			if (m_EventHandler != null)
				m_EventHandler.RowChanging((int)e.Action, e.Row);
		}

		private void DoRowChanged(object sender, DataRowChangeEventArgs e)
		{
			if (m_EventHandler != null)
				m_EventHandler.RowChanged((int)e.Action, e.Row);
		}

		private void DoRowDeleting(object sender, DataRowChangeEventArgs e)
		{
			if (m_EventHandler != null)
				m_EventHandler.RowDeleting((int)e.Action, e.Row);
		}

		private void DoRowDeleted(object sender, DataRowChangeEventArgs e)
		{
			if (m_EventHandler != null)
				m_EventHandler.RowDeleted((int)e.Action, e.Row);
		}

		/// <summary>
		/// ElemName stays empty when the event carries no DataColumn, as happens when the whole
		/// collection is refreshed.
		/// </summary>
		private void DoColumnsChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				string ElemName = "";
				if (e.Element != null && e.Element is DataColumn)
					ElemName = ((DataColumn)e.Element).ColumnName;
				m_EventHandler.ColumnsChanged((int)e.Action, ElemName);
			}
		}

		/// <summary>
		/// Passes the constraint's name, or an empty string when the element is not a Constraint.
		/// </summary>
		private void DoConstraintsChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				string ElemName = "";
				if (e.Element != null && e.Element is Constraint)
					ElemName = ((Constraint)e.Element).ConstraintName;
				m_EventHandler.ConstraintsChanged((int)e.Action, ElemName);
			}
		}

		/// <summary>
		/// Passes the relation's name, or an empty string when the element is not a DataRelation.
		/// DoParentRelationsChanged does the same for parent relations.
		/// </summary>
		private void DoChildRelationsChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				string ElemName = "";
				if (e.Element != null && e.Element is DataRelation)
					ElemName = ((DataRelation)e.Element).RelationName;
				m_EventHandler.ChildRelationsChanged((int)e.Action, ElemName);
			}
		}

		private void DoParentRelationsChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
		{
			if (m_EventHandler != null)
			{
				string ElemName = "";
				if (e.Element != null && e.Element is DataRelation)
					ElemName = ((DataRelation)e.Element).RelationName;
				m_EventHandler.ParentRelationsChanged((int)e.Action, ElemName);
			}
		}
		#endregion
		//private representation

		private DataTable m_Table = null;
		/// <summary>
		/// The row the cursor points at. It can be a detached row from AddRow that does not belong
		/// to Rows yet.
		/// </summary>
		private DataRow m_CurrentRow = null;
		/// <summary>
		/// The index of m_CurrentRow in Rows. -1 means no position or an unknown position, and
		/// newRowRecordNo means a pending new row.
		/// </summary>
		private int m_RecordNo = -1;

		/// <summary>
		/// The single receiver of forwarded events. It is assigned only through the EventHandler
		/// setter, which keeps the subscriptions in step with it.
		/// </summary>
		private IDataTableEvents m_EventHandler = null;
		/// <summary>
		/// The cached delegates, created on first subscription and kept so that the same instances
		/// can be removed later.
		/// </summary>
		private DataColumnChangeEventHandler m_OnColumnChanging = null;
		private DataColumnChangeEventHandler m_OnColumnChanged = null;
		private DataRowChangeEventHandler m_OnRowChanging = null;
		private DataRowChangeEventHandler m_OnRowChanged = null;
		private DataRowChangeEventHandler m_OnRowDeleting = null;
		private DataRowChangeEventHandler m_OnRowDeleted = null;
		private System.ComponentModel.CollectionChangeEventHandler m_OnColumnsChanged = null;
		private System.ComponentModel.CollectionChangeEventHandler m_OnConstraintsChanged = null;
		private System.ComponentModel.CollectionChangeEventHandler m_OnChildRelationsChanged = null;
		private System.ComponentModel.CollectionChangeEventHandler m_OnParentRelationsChanged = null;

		/// <summary>
		/// Set by RowEnumBegin and cleared by RowEnumEnd. While it is null, RowEnumNext returns
		/// false.
		/// </summary>
		private System.Collections.IEnumerator m_Enumerator = null;

	}
}
