using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for IDataColumnMappingProxy.
	/// </summary>
	[Guid("F23FBB27-580E-49A7-9E96-A6360715B70D")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataColumnMappingProxy
	{
		#region Properties
		/// <summary>
		/// Gets or sets the name of the table column.
		/// </summary>
		string DataSetColumn
		{ get; set; }

		/// <summary>
		/// Gets or sets the name of the source column.
		/// </summary>
		string SourceColumn
		{ get; set; }
		
		/// <summary>
		/// Gets the underlying .NET DataColumnMapping contained by this proxy.
		/// </summary>
		object DataColumnMapping
		{ get; }
		#endregion
	}
}
