/*
 * COM callback interface, IUnknown-based, that a data set proxy calls to report a failed merge and
 * changes to its tables and relations.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	[Guid("78F77269-28BD-4A61-96DF-517FF394B0AA")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataSetEvents
	{
		void MergeFailed (string Conflict, string TableName); 
		void TablesChanging (int Action, string TableName); 
		void TablesChanged (int Action, string TableName); 
		void RelationsChanged (int Action, string RelationName);
	}
}
