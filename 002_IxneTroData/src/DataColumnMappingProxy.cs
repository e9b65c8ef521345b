using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Implementation of IDataColumnMappingProxy.
	/// </summary>
	[Guid("6F1DABDE-1DEB-4267-95BE-EF9B3C8BED06")]
	public class DataColumnMappingProxy: MarshalByRefObject, IDataColumnMappingProxy 
	{
		/// <summary>
		/// Creates new instance of DataColumnMappingProxy class using an original DataColumnMapping.
		/// </summary>
		/// <param name="AColumnMapping">Original DataColumnMapping.</param>
		public DataColumnMappingProxy(DataColumnMapping AColumnMapping)
		{
			m_ColumnMapping = AColumnMapping;
		}

		/// <summary>
		/// Holds IDataColumnMapping object.
		/// </summary>
		public object DataColumnMapping
		{
			get { return m_ColumnMapping; }
		}

		// Implementation of IDataColumnMappingProxy.

		/// <summary>
		/// Name of the column to map to in a table in a System.Data.DataSet.
		/// </summary>
		public string DataSetColumn
		{
			get
			{
				// Throws NullReferenceException when the proxy was built with a null mapping.
				return m_ColumnMapping.DataSetColumn;
			}
			set
			{
				m_ColumnMapping.DataSetColumn = value;
			}
		}

		/// <summary>
		/// Name of the case-insensitive column from a result set which maps to a System.Data.DataColumn
		/// </summary>
		public string SourceColumn
		{
			get
			{
				return m_ColumnMapping.SourceColumn;
			}
			set
			{
				m_ColumnMapping.SourceColumn = value;
			}
		}

		private DataColumnMapping m_ColumnMapping = null;
	}
}
