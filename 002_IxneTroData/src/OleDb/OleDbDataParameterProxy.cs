/*
 * Adds OleDbType and a settable IsNullable to the shared parameter proxy, casting m_param to
 * OleDbParameter for each.
 */
using System;
using System.Runtime.InteropServices;

using System.Data.OleDb;

namespace IxneTro.Data.OleDb
{
	/// <summary>
	/// Summary description for OleDbDataParameterProxy.
	/// </summary>
	[Guid("376C2D1A-D128-450C-96CE-220FBDE6622C")]
	public class OleDbDataParameterProxy : DbDataParameterProxy, IOleDbDataParameterProxy
	{
		public OleDbDataParameterProxy(object Parameter) : base(Parameter)
		{
		}
		
		public int OleDbType
		{
			[return:MarshalAs( UnmanagedType.I4 )]
			get
			{
				// An int from COM is cast to OleDbType unchecked; a wrapped parameter that is not
				// an OleDbParameter throws InvalidCastException.
				return (int)((OleDbParameter)m_param).OleDbType;
			}
			[param:MarshalAs( UnmanagedType.I4 )]
			set
			{
				((OleDbParameter)m_param).OleDbType = (System.Data.OleDb.OleDbType)value;
			}
		}

		/// <summary>
		/// Hides the read-only base IsNullable: reads go through the interface, and writes need the
		/// OleDb cast.
		/// </summary>
		public bool IsNullable
		{
			get
			{
				return m_param.IsNullable;
			}
			set
			{
				((OleDbParameter)m_param).IsNullable = value;
			}
		}

	}
}
