/*
 * Adds SqlDbType, a settable IsNullable and Offset to the shared parameter proxy by casting
 * m_param to SqlParameter.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.SqlClient;

namespace IxneTro.Data.SqlClient
{
	[Guid("A2EF045B-90B2-4F62-ACC4-74A4A4A80582")]
	public class SqlDataParameterProxy : DbDataParameterProxy, ISqlDataParameterProxy
	{
		public SqlDataParameterProxy(object Parameter) : base(Parameter)
		{
		}
		
		public int SqlDbType
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				// Setting SqlDbType from an int casts without validation; a wrapped parameter that
				// is not a SqlParameter throws InvalidCastException.
				return (int)((SqlParameter)m_param).SqlDbType;
			}
			[param:MarshalAs( UnmanagedType.I4 )]
			set
			{
				((SqlParameter)m_param).SqlDbType = (System.Data.SqlDbType)value;
			}
		}

		public bool IsNullable
		{
			get
			{
				// Reads go through the IDataParameter interface, while the setter needs the
				// SqlParameter cast.
				return m_param.IsNullable;
			}
			set
			{
				((SqlParameter)m_param).IsNullable = value;
			}
		}

		public int Offset
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				return ((SqlParameter)m_param).Offset;
			}
			[param:MarshalAs( UnmanagedType.I4 )]
			set
			{
				((SqlParameter)m_param).Offset = value;
			}
		}

	}
}
