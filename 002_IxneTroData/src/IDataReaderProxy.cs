using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents a .NET IDataReader wrapped by a COM object.
	/// </summary>
	[Guid("57502AE0-E0B1-4E31-97AC-FA36C7DDBAF3")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataReaderProxy
	{
		/// <summary>
		/// Represents .NET IDataReaderProxy.DataReader value;
		/// </summary>
		object DataReader
		{ get; }
		
		/// <summary>
		/// Represents .NET IDataReaderProxy.Depth property.
		/// </summary>
		int Depth
		{ get; }

		/// <summary>
		/// Represents .NET IDataReaderProxy.IsClosed property.
		/// </summary>
		bool IsClosed
		{ get; }

		/// <summary>
		/// Represents .NET IDataReaderProxy.RecordsAffected property.
		/// </summary>
		int RecordsAffected
		{ get; }

		/// <summary>
		/// Closes the reader; the other members are not to be used after this.
		/// </summary>
		void Close();

		/// <summary>
		/// Returns column metadata as a DataTable passed as an object.
		/// </summary>
		object GetSchemaTable();

		/// <summary>
		/// Moves to the next result set of a batch; false when none is left.
		/// </summary>
		bool NextResult();

		/// <summary>
		/// Moves to the next row; call it before reading the first row.
		/// </summary>
		bool Read();

		/// <summary>
		/// Represents .NET IDataReaderProxy.FieldCount property.
		/// </summary>
		int FieldCount
		{ get; }

		/// <summary>
		/// Represents .NET IDataReaderProxy.get_Item method.
		/// </summary>
		object get_Item(int i);
		
		/// <summary>
		/// Reads a field by column name instead of ordinal.
		/// </summary>
		object get_ItemByName(String Name);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetDataTypeName method.
		/// </summary>
		String GetDataTypeName(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetFieldType method.
		/// </summary>
		System.Type GetFieldType(int i);

		/// <summary>
		/// Field type as a type code, using the same codes as the column type codes.
		/// </summary>
		int GetFieldTypeCode(int i);

		/// <summary>
		/// Name and ordinal convert between a column's name and its index.
		/// </summary>
		String GetName(int i);

		int GetOrdinal(String Name);
		
		/// <summary>
		/// Test this before the typed getters, which do not accept DBNull.
		/// </summary>
		bool IsDBNull(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetValue method.
		/// </summary>
		void GetValue(int i, out Object fieldValue);

		/// <summary>
		/// Fills the caller's array and returns how many values were copied.
		/// </summary>
		int GetValues(Object[] values);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetBoolean method.
		/// </summary>
		bool GetBoolean(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetByte method.
		/// </summary>
		byte GetByte(int i);

		/// <summary>
		/// GetBytes and GetChars copy a chunk of a long field and return the count read.
		/// </summary>
		long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferOffset, int length);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetChar method.
		/// </summary>
		char GetChar(int i);

		long GetChars(int i, long fieldOffset, char[] buffer, int bufferOffset, int length);

		/// <summary>
		/// Returns a nested reader for the field.
		/// </summary>
		IDataReaderProxy GetData(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetDateTime method.
		/// </summary>
		DateTime GetDateTime(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetDecimal method.
		/// </summary>
		decimal GetDecimal(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetDouble method.
		/// </summary>
		double GetDouble(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetFloat method.
		/// </summary>
		float GetFloat(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetGuid method.
		/// </summary>
		Guid GetGuid(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetInt16 method.
		/// </summary>
		short GetInt16(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetInt32 method.
		/// </summary>
		int GetInt32(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetInt64 method.
		/// </summary>
		long GetInt64(int i);

		/// <summary>
		/// Represents .NET IDataReaderProxy.GetString method.
		/// </summary>
		void GetString(int i, out String stringValue);
	}
}
