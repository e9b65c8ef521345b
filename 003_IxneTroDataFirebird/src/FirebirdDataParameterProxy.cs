/*
 * Wraps a parameter that must be an FbParameter and exposes its Firebird type and character set as
 * ints, cast to and from the provider's enums without range checks.
 */
using System;
using System.Runtime.InteropServices;

namespace IxneTro.Data.Firebird
{
	[
	Guid("AD4BB24A-E367-43E4-8657-235B3D5B66BF")
	]
	public class FirebirdDataParameterProxy : DbDataParameterProxy, IFirebirdDataParameterProxy
	{
		public FirebirdDataParameterProxy(object Parameter) : base(Parameter) {}

		public int FbDbType
		{
			get
			{
				return (int)((FirebirdSql.Data.FirebirdClient.FbParameter)m_param).FbDbType;
			}
			set
			{
				((FirebirdSql.Data.FirebirdClient.FbParameter)m_param).FbDbType = (FirebirdSql.Data.FirebirdClient.FbDbType)value;
			}
		}

		public bool IsNullable
		{
			get
			{
				// Reading goes through the general parameter interface, while writing needs the
				// FbParameter cast.
				return m_param.IsNullable;
			}
			set
			{
				((FirebirdSql.Data.FirebirdClient.FbParameter)m_param).IsNullable = value;
			}
		}

		public int Charset
		{
			get
			{
				return (int)((FirebirdSql.Data.FirebirdClient.FbParameter)m_param).Charset;
			}
			set
			{
				((FirebirdSql.Data.FirebirdClient.FbParameter)m_param).Charset = (FirebirdSql.Data.FirebirdClient.FbCharset)value;
			}
		}
	}
}
