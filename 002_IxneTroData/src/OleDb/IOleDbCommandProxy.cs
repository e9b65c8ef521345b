/*
 * COM interface adding, for OLE DB command proxies, a single call that resets the command timeout.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Summary description for IOleDbCommand.
	/// </summary>
	[Guid("5AC464D1-B654-4F05-8B55-02232030A42B")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleDbCommandProxy
	{
		void ResetCommandTimeout();
	}
}
