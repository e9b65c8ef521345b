using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents the .NET DbDataParameter intereface wrapped by a COM object.
	/// </summary>
	[Guid("DD964915-C83D-4F0A-9904-7CE19E3ECDAB")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbDataParameterProxy
	{

		/// <summary>
		/// Returns the DbDataParameter object.
		/// </summary>
		object DataParameter
		{ get; }


		/// <summary>
		/// Integer value of the DbType enum.
		/// </summary>
		System.Int32 DbType
		{ get; set; }

		/// <summary>
		/// Integer value of ParameterDirection.
		/// </summary>
		Int32 Direction
		{ get; set; }


		/// <summary>
		/// Read-only here, unlike the OLE DB parameter interface.
		/// </summary>
		Boolean IsNullable
		{ get; }


		/// <summary>
		/// Parameter name as the provider expects it.
		/// </summary>
		String ParameterName
		{ get; set; }


		/// <summary>
		/// Column that supplies the value during adapter updates.
		/// </summary>
		String SourceColumn
		{ get; set; }


		/// <summary>
		/// Integer value of DataRowVersion.
		/// </summary>
		Int32 SourceVersion
		{ get; set; }


		/// <summary>
		/// Null and DBNull are distinct values.
		/// </summary>
		Object Value
		{ get; set; }


		/// <summary>
		/// Precision and Scale apply to numeric values.
		/// </summary>
		Byte Precision
		{ get; set; }


		Byte Scale
		{ get; set; }


		/// <summary>
		/// Maximum size in bytes or characters.
		/// </summary>
		Int32 Size
		{ get; set; }
	}
}
