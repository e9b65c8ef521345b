using System;
using System.Runtime.InteropServices;
using System.Data;
using System.Data.Common;

namespace IxneTro.Data
{
	/// <summary>
	/// Represents a .NET IDbCommand interface wrapped by a COM object.
	/// </summary>
	[Guid("897FDEA4-EEB0-41BF-8E90-0D755DF0E692")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbCommandProxy
	{
		/// <summary>
		/// Gets the underlying .NET DbCommand contained by this proxy.
		/// </summary>
		object Command
		{ get; }

		/// <summary>
		/// Represents .NET IDbCommand.CommandText property.
		/// </summary>
		String CommandText
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.CommandTimeout property.
		/// </summary>
		int CommandTimeout
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.CommandType property.
		/// </summary>
		int CommandType
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.UpdatedRowSource property.
		/// </summary>
		int UpdatedRowSource
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.Connection property.
		/// </summary>
		object Connection
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.Transaction property.
		/// </summary>
		object Transaction
		{ get; set; }

		/// <summary>
		/// Represents .NET IDbCommand.ExecuteNonQuery() method.
		/// </summary>
		/// <returns>Number of rows affected.</returns>
		int ExecuteNonQuery();

		/// <summary>
		/// Represents .NET IDbCommand.ExecuteScalar() method.
		/// </summary>
		/// <param name="result">Result object.</param>
		void ExecuteScalar(out Object result);

		/// <summary>
		/// Represents .NET IDbCommand.ExecuteReader()  method.
		/// </summary>
		/// <returns>DataReaderProxy representing .NET IDataReader object.</returns>
		IDataReaderProxy ExecuteDataReader(int CommandBehavior);

		/// <summary>
		/// Represents .NET IDbCommand.Cancel() method.
		/// </summary>
		void Cancel();

		/// <summary>
		/// Represents .NET IDbCommand.Prepare() method.
		/// </summary>
		void Prepare();

		/// <summary>
		/// Represents .NET IDbCommand.Create().
		/// </summary>
		/// <returns>A DbDataParameterProxy representing a .NET DbParameter.</returns>
		IDbDataParameterProxy CreateAndAddParameter();

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Remove() method for the parameter given its object.
		/// </summary>
		/// <param name="Parameter">Parameter object.</param>
		void RemoveParameter(Object Parameter);

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Insert() method.
		/// </summary>
		/// <param name="Index">Insert position.</param>
		/// <param name="Parameter">Parameter object.</param>
		void InsertParameter(int Index, Object Parameter);

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Clear() method.
		/// </summary>
		void ClearParameters();

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Refresh() method.
		/// </summary>
		void DeriveParameters();

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Length property.
		/// </summary>
		int ParameterCount
		{ get; }

		/// <summary>
		/// Represents .NET IDbCommand.Parameters.Get() method.
		/// </summary>
		/// <param name="Index">Parameter index</param>
		/// <returns>DbDataParameterProxy representing .NET Parameter object.</returns>
		IDbDataParameterProxy getParameterProxy(int Index);
	}
}
