using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Extra members available only on OLE DB connections.
	/// </summary>
	[Guid("657C0997-7617-4986-81AF-E2933FA3477B")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleDbConnectionProxy
	{
		/// <summary>
		/// Read only. Represents a .NET OleDbConnection.DataSource property.
		/// </summary>
		String DataSource
		{ get; }

		/// <summary>
		/// Read only. Represents a .NET OleDbConnection.Provider property.
		/// </summary>
		String Provider
		{ get; }

		/// <summary>
		/// Read only. Represents a .NET OleDb class name
		/// </summary>
		String ServerVersion
		{ get; }

		/// <summary>
		/// Represents .NET IDbConnection.GetOleDbSchemaTable method.
		/// </summary>
		/// <param name="schema">A Schema guid.</param>
		/// <param name="restrictions">Array of Schema restrictions.</param>
		/// <returns>A DataSetProxy interface representing a .NET DataTable object.</returns>
		object GetOleDbSchemaTable(Guid schema, Object[] restrictions);
	}
}
