using System;
using System.Runtime.InteropServices;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
	/// <summary>
	/// This interface represents the .NET SqlTransaction wrapped by a COM object
	/// and implements method not implemented by DbTransactionProxy.
	/// </summary>
	[Guid("DCAAA7D7-B17A-4e43-A380-6C4DAE1D041E")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]	
	public interface ISqlTransactionProxy
	{
		/// <summary>
		/// Represents .NET SqlTransaction.Rollback() method overloaded by
		/// tranasction name.
		/// </summary>
		void RollbackWithName (string TransactionName);
		
		/// <summary>
		/// Represents .NET SqlTransaction.Save() method.
		/// </summary>
		void Save(string SavePointName); 
	}
}
