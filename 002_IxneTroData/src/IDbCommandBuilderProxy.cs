/*
 * COM interface over a command builder: set its data adapter and quoting, then read the generated
 * update, insert and delete commands as proxies or as text.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents the .NET DbCommandBuilder wrapped by a COM object.
	/// </summary>
	[Guid("9D8BBC43-93A4-4015-A0DB-415B6053637D")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbCommandBuilderProxy
	{
		object DataAdapter
		{ get; set; }

		string QuotePrefix
		{ get; set; }

		string QuoteSuffix
		{ get; set; }

		void RefreshSchema();

		IDbCommandProxy UpdateCommand
		{ get; }

		IDbCommandProxy InsertCommand
		{ get; }
		
		IDbCommandProxy DeleteCommand
		{ get; }
		
		/// <summary>
		/// In the SQL implementation these return an empty string, not null, when no command is
		/// built.
		/// </summary>
		string UpdateCommandText
		{ get; }
		
		string InsertCommandText
		{ get; }
		
		string DeleteCommandText
		{ get; }
	}
}
