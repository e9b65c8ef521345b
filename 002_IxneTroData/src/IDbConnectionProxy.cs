using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// This object represents a .NET IDbConnection wrapped by a COM object.
	/// </summary>
	[Guid("6851F571-9B99-4871-ACEE-9B9AB8F003A1")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbConnectionProxy
	{
		/// <summary>
		/// Represents .NET IDbConnection.Connection property.
		/// </summary>
		object Connection
		{ get; }

		/// <summary>
		/// Receives state-change and info-message callbacks; leave it null if no events are needed.
		/// </summary>
		IDbConnectionEvents EventHandler
		{ get; set; }

		/// <summary>
		/// Connection string in the provider's own format.
		/// </summary>
		String ConnectionString
		{ get; set; }

		/// <summary>
		/// Seconds to wait when opening, as the provider reports it; read-only here.
		/// </summary>
		int ConnectionTimeout
		{ get; }

		/// <summary>
		/// Represents .NET IDbConnection.Database property.
		/// </summary>
		String Database
		{ get; }

		/// <summary>
		/// Connection state as the integer value of ConnectionState, which is a flags enum.
		/// </summary>
		int State
		{ get; }

		/// <summary>
		/// Represents .NET IDbConnection.Open() method.
		/// </summary>
		void Open();

		/// <summary>
		/// Represents .NET IDbConnection.Close() method.
		/// </summary>
		void Close();

		/// <summary>
		/// Represents .NET IDbConnection.ChangeDatabase() method.
		/// </summary>
		void ChangeDatabase(String databaseName);

		/// <summary>
		/// Represents .NET IDbConnection.ExecuteNonQuery() method.
		/// </summary>
		/// <param name="CommandText">SQL statement.</param>
		/// <returns>Number of records affected.</returns>
		int ExecuteNonQuery (String CommandText);

		/// <summary>
		/// Represents .NET IDbConnection.ExecuteScalar method.
		/// </summary>
		/// <param name="CommandText">SQL statement</param>
		/// <param name="result">Result object</param>
		void ExecuteScalar (String CommandText, out object result); 

		/// <summary>
		/// Represents .NET IDbConnection.ExecuteReader method.
		/// </summary>
		/// <param name="CommandText">SQL statement.</param>
		/// <param name="CommandBehavior">Command behavior.</param>
		/// <returns>A DataReaderProxy interface representing a .NET DataReader object.</returns>
		IDataReaderProxy ExecuteReader (String CommandText, int CommandBehavior); 

		/// <summary>
		/// Represents .NET IDbConnection.BeginTransaction() method.
		/// </summary>
		/// <returns>A DbTransactionProxy interface representing a .NET DbTransaction object.</returns>
		IDbTransactionProxy BeginTransaction ();
		
		/// <summary>
		/// Represents .NET IDbConnection.BeginTransaction() method (overloaded version).
		/// </summary>
		/// <returns>A DbTransactionProxy interface representing a .NET DbTransaction object.</returns>
		IDbTransactionProxy BeginTransactionWithIsoLevel (int IsolationLevel);
	}

}
