/*
 * Wraps any IDataParameter for COM callers, converting enumeration properties to and from int and
 * marking ints and strings with explicit COM marshaling. Provider-specific subclasses add typed
 * members over the same m_param.
 */
using System;
using System.Runtime.InteropServices;

using System.Data;
using System.Data.Common;


namespace IxneTro.Data
{
	/// <summary>
	/// COM class proxy for System.Data.IDbDataParameter
	/// </summary>
	[Guid("6F93A29C-566A-4F90-828B-C99A89F00643")]
	public class DbDataParameterProxy : System.MarshalByRefObject, IDbDataParameterProxy
	{
        [ComVisible(false)]
        protected System.Data.IDataParameter m_param = null;

		/// <summary>
		/// Create a new instance of DbDataParameterProxy class.
		/// </summary>
		public DbDataParameterProxy(object Parameter) : base()
		{
			// A non-null object that is not an IDataParameter fails here with InvalidCastException
			// rather than on first use.
			m_param = (System.Data.IDataParameter)Parameter;
		}

		public object DataParameter 
		{
			get 
			{
				return m_param;
			}
		}

		#region IDbDataParameterProxy Members

		public int DbType
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				// Enumeration values travel as I4, and the setter casts the int back without
				// checking its range.
				return (int)m_param.DbType;
			}
			[param:MarshalAs( UnmanagedType.I4 )] 
			set
			{
				m_param.DbType = (System.Data.DbType)value;
			}
		}
		public int Direction
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				return (int)m_param.Direction;
			}
			[param:MarshalAs( UnmanagedType.I4 )] 
			set
			{
				m_param.Direction = (System.Data.ParameterDirection)value;
			}
		}
		/// <summary>
		/// Read-only here; the OleDb and Sql subclasses declare their own IsNullable with a setter.
		/// </summary>
		public bool IsNullable
		{
			get
			{
				return m_param.IsNullable;
			}
		}

		public string ParameterName
		{
			[return:MarshalAs(UnmanagedType.BStr)]
			get
			{
				return m_param.ParameterName;
			}
			set
			{
				m_param.ParameterName = value;
			}
		}
		public string SourceColumn
		{
			[return:MarshalAs(UnmanagedType.BStr)]
			get
			{
				return m_param.SourceColumn;
			}
			set
			{
				m_param.SourceColumn = value;
			}
		}

		public int SourceVersion
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				return (int)m_param.SourceVersion;
			}
			[param:MarshalAs( UnmanagedType.I4 )] 
			set
			{
				m_param.SourceVersion = (System.Data.DataRowVersion)value;
			}
		}

		public object Value
		{
			get
			{
				// Value passes through as object in both directions, with no conversion by the
				// proxy.
				return m_param.Value;
			}
			set
			{
				m_param.Value = value;
			}
		}

		public byte Precision
		{
			get
			{
				// Precision, Scale and Size exist only on IDbDataParameter, so each access casts
				// m_param. That cast throws InvalidCastException when the wrapped object
				// implements just IDataParameter.
				return ((System.Data.IDbDataParameter)m_param).Precision;
			}
			set
			{
				((System.Data.IDbDataParameter)m_param).Precision = value;
			}
		}

		public byte Scale
		{
			get
			{
				return ((System.Data.IDbDataParameter)m_param).Scale;
			}
			set
			{
				((System.Data.IDbDataParameter)m_param).Scale = value;
			}
		}

		public int Size
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				return ((System.Data.IDbDataParameter)m_param).Size;
			}
			[param:MarshalAs( UnmanagedType.I4 )]
			set
			{
				((System.Data.IDbDataParameter)m_param).Size = value;
			}
		}

		#endregion

    }
}
