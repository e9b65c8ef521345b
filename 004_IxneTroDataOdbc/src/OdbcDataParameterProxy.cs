/*
 * Adds ODBC parameter properties to DbDataParameterProxy by casting the wrapped m_param to
 * OdbcParameter.
 */
using System;
using System.Data.Odbc;
using IxneTro.Data;

namespace IxneTro.Data.Odbc
{
	public interface IOdbcDataParameterProxy
	{
		// Properties
		int OdbcType { get; set; }

		Boolean IsNullable { get; set; }
	}

	public class OdbcDataParameterProxy : DbDataParameterProxy, IOdbcDataParameterProxy
	{
		public OdbcDataParameterProxy(Object Parameter) : base(Parameter)
		{
		}

		/// <summary>
		/// OdbcType is exposed as its underlying integer, so reads and writes convert between int
		/// and the System.Data.Odbc.OdbcType enum.
		/// </summary>
		public int OdbcType
		{
			get
			{
				return (int)((OdbcParameter)m_param).OdbcType;
			}
			set
			{
				((OdbcParameter)m_param).OdbcType = (System.Data.Odbc.OdbcType)value;
			}
		}

		public Boolean IsNullable
		{
		 	get
			{
				return m_param.IsNullable;
			}
			set
			{
				((OdbcParameter)m_param).IsNullable = value;
			}
		}
	}
}
