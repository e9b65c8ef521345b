/*
 * Forwards cursor and field access on an IDataReader, casting the same object to IDataRecord once
 * so the field getters need no cast per call. The reader is either handed in or produced by
 * executing a command, and the proxy disposes it in its finalizer. Callers advance with Read or
 * NextResult, then read fields of the current row by ordinal or by name. Nested data from GetData
 * comes back in a new proxy of the same kind.
 */
using System;
using System.Text;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    [Guid("B21673AF-5CBC-4451-A303-540A04995B69")]
    public class DataReaderProxy : MarshalByRefObject, IDataReaderProxy
    {
        internal IDataReader m_DataReader = null;
        /// <summary>
        /// This is the same object as m_DataReader, held as IDataRecord. IDataReader extends
        /// IDataRecord, so the cast in the constructors always succeeds for a non-null reader.
        /// </summary>
        internal IDataRecord m_DataRecord = null;
        public DataReaderProxy(IDataReader reader)
        {
            m_DataReader = reader;
            m_DataRecord = (IDataRecord)m_DataReader;
        }
        public DataReaderProxy(IDbCommand command)
        {
            // ExecuteReader runs the command during construction, so any failure surfaces from the
            // constructor and no proxy is created.
            m_DataReader = command.ExecuteReader();
            m_DataRecord = (IDataRecord)m_DataReader;
        }
        ~DataReaderProxy()
        {
            // Runs when the proxy is collected, disposing the reader even if the caller never
            // called Close.
            if (m_DataReader != null) m_DataReader.Dispose();
        }
        public object DataReader {
            get { return m_DataReader; }
        }
        public int Depth { 
            get { return m_DataReader.Depth; }
        }
        public bool IsClosed {
            get { return m_DataReader.IsClosed; }
        }
        public int RecordsAffected {
            get { return m_DataReader.RecordsAffected; }
        }
        public void Close()
        {
            m_DataReader.Close();
        }
        public object GetSchemaTable()   {
            return m_DataReader.GetSchemaTable();
        }
        public bool NextResult() {
            return m_DataReader.NextResult();
        }
        public bool Read() {
            return m_DataReader.Read();
        }
        public int FieldCount
        {
            get { return m_DataRecord.FieldCount; }
        }
        public object get_Item(int i) {
            return m_DataRecord[i];
        }
        public object get_ItemByName(string Name) {
            return m_DataRecord[Name];
        }
        public string GetDataTypeName(int i) {
            return m_DataRecord.GetDataTypeName(i);
        }
        public Type GetFieldType(int i) {
            return m_DataRecord.GetFieldType(i);
        }
        public int GetFieldTypeCode(int i) {
            // Uses the same numeric-code mapping as DataColumnProxy.DataTypeCode, applied to the
            // field's Type.
            return (int)Utils.GetTypeCode(m_DataRecord.GetFieldType(i));
        }
        public string GetName(int i) {
            return m_DataRecord.GetName(i);
        }
        public int GetOrdinal(string Name) {
            return m_DataRecord.GetOrdinal(Name);
        }
        public bool IsDBNull(int i) {
            return m_DataRecord.IsDBNull(i);
        }
        /// <summary>
        /// The value is returned through an out parameter rather than the return value. Null fields
        /// come back as DBNull.Value.
        /// </summary>
        public void GetValue(int i, out object fieldValue) {
            fieldValue = m_DataRecord.GetValue(i);
        }
        /// <summary>
        /// Fills the caller's array up to its length and returns how many values were copied. For
        /// example, a 3-slot array for a 5-column row gets 3.
        /// </summary>
        public int GetValues(object[] values) {
            return m_DataRecord.GetValues(values);
        }
        public bool GetBoolean(int i) {
            return m_DataRecord.GetBoolean(i);
        }
        public byte GetByte(int i) {
            return m_DataRecord.GetByte(i);
        }
        /// <summary>
        /// Copies up to length bytes, starting at fieldOffset in the field, into buffer at
        /// bufferOffset, and returns the number copied. Under IDataRecord, a null buffer returns
        /// the field's total length instead.
        /// </summary>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferOffset, int length) {
            return m_DataRecord.GetBytes(i, fieldOffset, buffer, bufferOffset, length);
        }
        public char GetChar(int i) {
            return m_DataRecord.GetChar(i);
        }
        public long GetChars(int i, long fieldOffset, char[] buffer, int bufferOffset, int length) {
            return m_DataRecord.GetChars(i, fieldOffset, buffer, bufferOffset, length);
        }
        public IDataReaderProxy GetData(int i) {
            // The nested reader is wrapped in a new proxy, which disposes it in its own finalizer.
            return new DataReaderProxy(m_DataRecord.GetData(i));
        }
        public DateTime GetDateTime(int i) {
            return m_DataRecord.GetDateTime(i);
        }
        public decimal GetDecimal(int i) {
            return m_DataRecord.GetDecimal(i);
        }
        public double GetDouble(int i) {
            return m_DataRecord.GetDouble(i);
        }
        public float GetFloat(int i) {
            return m_DataRecord.GetFloat(i);
        }
        public Guid GetGuid(int i) {
            return m_DataRecord.GetGuid(i);
        }
        public short GetInt16(int i) {
            return m_DataRecord.GetInt16(i);
        }
        public int GetInt32(int i) {
            return m_DataRecord.GetInt32(i);
        }
        public long GetInt64(int i) {
            return m_DataRecord.GetInt64(i);
        }
        public void GetString(int i, out string stringValue) {
            stringValue = m_DataRecord.GetString(i);
        }
    }
}
