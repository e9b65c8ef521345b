using System;
using System.Runtime.InteropServices;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Extra members available only on OLE DB parameters.
	/// </summary>
	[Guid("FE89CA6F-B448-43F0-8054-A9E73DD4FC4F")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleDbDataParameterProxy
	{
		/// <summary>
		/// Represents .NET OleDbParameter.OleDbType property.
		/// </summary>
		int OleDbType
		{ set; get; }

		/// <summary>
		/// Represents .NET OleDbParameter.IsNullable property.
		/// </summary>
		bool IsNullable
		{ set; get; }

	}
}
