/*
 * Helpers shared by the proxies to turn column arrays into semicolon-separated name lists and
 * back, and to map column types to the integer codes that COM clients pass instead of types. Codes
 * follow System.TypeCode, with two extra values for Guid and byte arrays, which the enum has no
 * member for.
 */
using System;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
    using Type = System.Type;

    internal class Utils
    {
        /// <summary>
        /// Joins column names with ';' and no spaces; a null array or one with no columns gives an
        /// empty string. Example: columns Id and Name give "Id;Name".
        /// </summary>
        internal static String ColumnsToString(DataColumn[] Columns)
        {
            String Result = "";

            if (Columns == null)
                return Result;

            foreach(DataColumn Column in Columns)
            {
                if (Result.Length > 0)
                    Result += ";";

                Result += Column.ColumnName;
            }

            return Result;
        }
    	
        internal static DataColumn[] StringToColumns(DataTable table, String Columns)
        {
            // An empty list returns null before the table is checked, so a null table is only
            // rejected when names are given.
            if (Columns.Length == 0)
                return null;

            if (table == null)
                throw new ArgumentNullException("Table can not be null.");

            // Pieces are not trimmed, so "Id; Name" looks for a column called " Name".
            String[] ColumnsList = Columns.Split(';');

            DataColumn[] ColumnsArray = new DataColumn[ColumnsList.Length];

            for(int i=0; i<ColumnsList.Length; i++)
            {
                ColumnsArray[i] = table.Columns[ColumnsList[i]];

                // Any name not found throws, so the returned array never holds a null entry.
                if (ColumnsArray[i] == null)
                    throw new ArgumentException(String.Format("Can not find column \"{0}\" in table \"{1}\".",ColumnsList[i], table.TableName));
            }

            return ColumnsArray;
        }

        /// <summary>
        /// Both values lie above every System.TypeCode member, so they cannot clash with a real
        /// code.
        /// </summary>
        internal static int TypeCode_Guid = 101;
        internal static int TypeCode_ByteArray = 102;

        internal static int GetTypeCode(Type t)
        {
            if (t == typeof(Guid))
                return TypeCode_Guid;

            if (t == typeof(Byte[]))
                return TypeCode_ByteArray;

            // A char array reports the String code, so converting that code back yields string,
            // not char[].
            if (t == typeof(Char[]))
                return (int)System.TypeCode.String;

            return (int)Type.GetTypeCode(t);
        }

        internal static Type GetTypeFromTypeCode(int TypeCode)
        {
            if (TypeCode == (int)System.TypeCode.Boolean) 
                return typeof(bool);

            if (TypeCode == (int)System.TypeCode.Byte) 
                return typeof(byte);

            if (TypeCode == (int)System.TypeCode.Char) 
                return typeof(char);

            if (TypeCode == (int)System.TypeCode.DateTime) 
                return typeof(DateTime);

            if (TypeCode == (int)System.TypeCode.Decimal) 
                return typeof(decimal);

            if (TypeCode == (int)System.TypeCode.Double) 
                return typeof(double);

            if (TypeCode == (int)System.TypeCode.Int16) 
                return typeof(short);

            if (TypeCode == (int)System.TypeCode.Int32)
                return typeof(int);

            if (TypeCode == (int)System.TypeCode.Int64)
                return typeof(long);

            if (TypeCode == (int)System.TypeCode.Object) 
                return typeof(Object);

            if (TypeCode == (int)System.TypeCode.SByte) 
                return typeof(sbyte);

            if (TypeCode == (int)System.TypeCode.Single) 
                return typeof(float);

            if (TypeCode == (int)System.TypeCode.String) 
                return typeof(String);

            if (TypeCode == (int)System.TypeCode.UInt16) 
                return typeof(UInt16);

            if (TypeCode == (int)System.TypeCode.UInt32) 
                return typeof(UInt32);

            if (TypeCode == (int)System.TypeCode.UInt64) 
                return typeof(UInt64);
            
            if (TypeCode == Utils.TypeCode_Guid)
                return typeof(Guid);

            if (TypeCode == Utils.TypeCode_ByteArray)
                return typeof(Byte[]);

            // Codes with no branch above, such as Empty, DBNull or any unlisted number, end here;
            // a known code such as 9 (Int32) returns int earlier.
            throw new ArgumentException("Type code is invalid.");

        }
    }
}
