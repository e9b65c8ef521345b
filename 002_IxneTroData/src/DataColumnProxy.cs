/*
 * Exposes a DataColumn's schema settings through pass-through properties. Enum and Type values are
 * turned into ints for callers that work with numbers. Each setter writes straight into the
 * wrapped column, so the column's own validation and exceptions apply unchanged.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    [Guid("D3CA734A-2349-4D91-8B91-49EF586FCE91")]
    public class DataColumnProxy : MarshalByRefObject, IDataColumnProxy
    {
        /// <summary>
        /// Assigned once by the constructor and never replaced.
        /// </summary>
        DataColumn m_Column = null;

        /// <summary>
        /// Initializes a new instance of the DataColumnProxy class
        /// </summary>
        public DataColumnProxy(DataColumn column)
        {
            m_Column = column;
        }
        public DataColumn Column { get { return m_Column; } }
        public bool AllowDBNull
        {
            get { return m_Column.AllowDBNull; }
            set { m_Column.AllowDBNull = value; }
        }
        public bool AutoIncrement
        {
            get { return m_Column.AutoIncrement; }
            set { m_Column.AutoIncrement = value; }
        }
        public long AutoIncrementSeed
        {
            get { return m_Column.AutoIncrementSeed; }
            set { m_Column.AutoIncrementSeed = value; }
        }
        public long AutoIncrementStep
        {
            get { return m_Column.AutoIncrementStep; }
            set { m_Column.AutoIncrementStep = value; }
        }
        public string Caption
        {
            get { return m_Column.Caption; }
            set { m_Column.Caption = value; }
        }
        /// <summary>
        /// Exchanged as the underlying int of MappingType. The setter casts the int back to the
        /// enum before handing it to the column, which does its own checking.
        /// </summary>
        public int ColumnMapping
        {
            get { return (int)m_Column.ColumnMapping; }
            set { m_Column.ColumnMapping = (MappingType)value; }
        }
        public string ColumnName
        {
            get { return m_Column.ColumnName; }
            set { m_Column.ColumnName = value; }
        }
        public Type DataType
        {
            get { return m_Column.DataType; }
            set { m_Column.DataType = value; }
        }
        public object DefaultValue
        {
            get { return m_Column.DefaultValue; }
            set { m_Column.DefaultValue = value; }
        }
        public string Expression
        {
            get { return m_Column.Expression; }
            set { m_Column.Expression = value; }
        }
        public int MaxLength
        {
            get { return m_Column.MaxLength; }
            set { m_Column.MaxLength = value; }
        }
        public string Namespace
        {
            get { return m_Column.Namespace; }
            set { m_Column.Namespace = value; }
        }
        /// <summary>
        /// Read-only because the position is assigned by the owning table's column collection.
        /// </summary>
        public int Ordinal
        {
            get { return m_Column.Ordinal; }
        }
        public string Prefix
        {
            get { return m_Column.Prefix; }
            set { m_Column.Prefix = value; }
        }
        public bool ReadOnly
        {
            get { return m_Column.ReadOnly; }
            set { m_Column.ReadOnly = value; }
        }
        /// <summary>
        /// Returns the raw DataTable rather than a table proxy.
        /// </summary>
        public DataTable Table
        {
            get { return m_Column.Table; }
        }
        public bool Unique
        {
            get { return m_Column.Unique; }
            set { m_Column.Unique = value; }
        }
        /// <summary>
        /// An alternative to DataType for callers that use numeric codes. Utils maps between the
        /// column's Type and a code. The setter replaces DataType just as the DataType setter does.
        /// </summary>
        public int DataTypeCode
        {
            get { return (int)Utils.GetTypeCode(m_Column.DataType); }
            set { m_Column.DataType = Utils.GetTypeFromTypeCode(value); }
        }
        /// <summary>
        /// Extended properties live in the column's PropertyCollection, keyed by any object. A key
        /// that was never set reads back as null.
        /// </summary>
        public object get_ExtendedProperty(object Key)
        {
            return m_Column.ExtendedProperties[Key];
        }
        public void set_ExtendedProperty(object Key, object Value)
        {
            m_Column.ExtendedProperties[Key] = Value;
        }
    }
}
