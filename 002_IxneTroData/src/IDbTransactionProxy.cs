using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents the .NET DbTransaction wrapped by a COM object.
	/// </summary>
	[Guid("BB3B7B84-D1F2-49FF-B7E7-6D1C410006E8")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbTransactionProxy
	{
		/// <summary>
		/// Gets the underlying .NET DbTransaction contained by this proxy.
		/// </summary>
		object Transaction
		{ get; }

		/// <summary>
		/// Isolation level as the integer value of IsolationLevel.
		/// </summary>
		int IsolationLevel
		{ get; }

		/// <summary>
		/// Commit and Rollback end the transaction.
		/// </summary>
		void Commit();

		/// <summary>
		/// Undoes all work done in the transaction.
		/// </summary>
		void Rollback();
	}
}
