using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// This interface is implemented by any OLE DB .NET Data Provider data adapter.
	/// </summary>
	[Guid("35B6D6C4-97E9-4928-BCF0-E7D64D474DB2")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleDbDataAdapterProxy
	{
		/// <summary>
		/// Represents a .NET OleDbDataAdapter.FillFromRecordset method.
		/// </summary>
		/// <param name="DataSet">DataSet where the Recordset will be merged into.</param>
		/// <param name="Recordset">ADODB.Recordset client-side disconnected cursor.</param>
		/// <param name="TableName">Name of the table in the DataSet.</param>
		void FillFromRecordset(Object DataSet, Object Recordset, string TableName);		
	}
}
