using System;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
	/// <summary>
	/// Implementation of IDataTableMappingProxy.
	/// </summary>
	[Guid("A024DC9E-EDC7-4343-B1A4-FFA800FF3A85")]
	public class DataTableMappingProxy: MarshalByRefObject, IDataTableMappingProxy 
	{
		/// <summary>
		/// Creates new instance of DataTableMappingProxy class using an original DataTableMapping.
		/// </summary>
		/// <param name="ATableMapping">Original DataTableMapping.</param>
		public DataTableMappingProxy(DataTableMapping ATableMapping)
		{
			m_TableMapping = ATableMapping;
		}

		/// <summary>
		/// Holds IDataTableMapping object.
		/// </summary>
		public object DataTableMapping
		{
			get { return m_TableMapping; }
		}

		// Implementation of IDataTableMappingProxy.

		/// <summary>
		/// Name of the table in the System.Data.DataTable to map to.
		/// </summary>
		public string DataSetTable
		{
			get
			{
				return m_TableMapping.DataSetTable;
			}
			set
			{
				m_TableMapping.DataSetTable = value;
			}
		}

		/// <summary>
		/// Name of the case-insensitive System.Data.DataTable from a result set to map to a System.Data.DataTable.
		/// </summary>
		public string SourceTable
		{
			get
			{
				return m_TableMapping.SourceTable;
			}
			set
			{
				m_TableMapping.SourceTable = value;
			}
		}

		/// <summary>
		/// Returns column mappings count.
		/// </summary>
		public int ColumnMappingCount
		{
			get
			{
				return m_TableMapping.ColumnMappings.Count;
			}
		}

		/// <summary>
		/// Returns indexed column proxy object.
		/// </summary>
		public IDataColumnMappingProxy get_ColumnMapping(int Index)
		{
			// Each call wraps the stored mapping in a new proxy; changes go through to the shared
			// mapping object.
			return new DataColumnMappingProxy(m_TableMapping.ColumnMappings[Index]);
		}

		/// <summary>
		/// Creates and adds new column mapping.
		/// </summary>
		/// <returns>Column mapping.</returns>
		public IDataColumnMappingProxy AddColumnMapping()
		{
			// A blank mapping is added. The collection rejects duplicate source column names, so
			// it must be named before another blank one is added.
			DataColumnMapping colmapping = new DataColumnMapping();
			m_TableMapping.ColumnMappings.Add(colmapping);
			return new DataColumnMappingProxy(colmapping);
		}

		/// <summary>
		/// Removes column mappging.
		/// </summary>
		/// <param name="ColumnMapping">Column mapping.</param>
		public void RemoveColumnMapping(object ColumnMapping)
		{
			// Contains is checked first so an unknown or foreign mapping is ignored rather than
			// throwing.
			if (m_TableMapping.ColumnMappings.Contains(ColumnMapping))
			{
				m_TableMapping.ColumnMappings.Remove(ColumnMapping);
			}
		}

		/// <summary>
		/// Inserts column mapping.
		/// </summary>
		/// <param name="Index">Column mapping index.</param>
		/// <param name="ColumnMapping">Column mapping.</param>
		public void InsertColumnMapping(int Index, object ColumnMapping)
		{
			// The object must be a DataColumnMapping, not its proxy, or the collection throws.
			m_TableMapping.ColumnMappings.Insert(Index, ColumnMapping);
		}

		/// <summary>
		/// Clears column mappings collection.
		/// </summary>
		public void ClearColumnMappings()
		{
			m_TableMapping.ColumnMappings.Clear();
		}

		private DataTableMapping m_TableMapping = null;
	}
}
