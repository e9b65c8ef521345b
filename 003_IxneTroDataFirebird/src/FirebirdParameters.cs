/*
 * Two MarshalByRefObject wrappers let callers edit Firebird objects through interfaces: one over
 * an FbConnectionStringBuilder holding service connection settings, one over FbUserData for a
 * server user. Each either creates the wrapped object or takes an existing one; in the second
 * case, edits land on the caller's instance. String setters store an empty string when given null,
 * and enum-typed settings cross as ints.
 */
using System;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;
using FirebirdSql.Data.Services;
using FirebirdSql.Data.Isql;

namespace IxneTro.Data.Firebird
{
	[
	Guid("770FB95A-EB82-4E32-995C-C62A5EB452F4")
	]
	public class FirebirdServiceParameters : MarshalByRefObject, IFirebirdServiceParameters
	{
		/// <summary>
		/// When built from an existing builder, this field shares it, so FirebirdService sees every
		/// change made through this wrapper.
		/// </summary>
		private FbConnectionStringBuilder m_Parameters = null;
		public FirebirdServiceParameters()
		{
			m_Parameters = new FbConnectionStringBuilder();
		}

		public FirebirdServiceParameters(FbConnectionStringBuilder ServiceParams)
		{
			m_Parameters = ServiceParams;
		}

		public String Database
		{
			get
			{
				return m_Parameters.Database;
			}
			set
			{
				m_Parameters.Database = (value != null ? value : "");
			}
		}

		public String DataSource
		{
			get
			{
				return m_Parameters.DataSource;
			}
			set
			{
				m_Parameters.DataSource = (value != null ? value : "");
			}
		}

		public byte Dialect
		{
			get
			{
				// The builder's dialect is narrowed to a byte on the way out.
				return (byte)m_Parameters.Dialect;
			}
			set
			{
				m_Parameters.Dialect = value;
			}
		}

		public int PacketSize
		{
			get
			{
				return m_Parameters.PacketSize;
			}
			set
			{
				m_Parameters.PacketSize = value;
			}
		}

		public int Port
		{
			get
			{
				return m_Parameters.Port;
			}
			set
			{
				m_Parameters.Port = value;
			}
		}

		public String Role
		{
			get
			{
				return m_Parameters.Role;
			}
			set
			{
				m_Parameters.Role = (value != null ? value : "");
			}
		}

		public int ServerType
		{
			get
			{
				return (int)m_Parameters.ServerType;
			}
			set
			{
				// Any int is accepted and cast to FbServerType.
				m_Parameters.ServerType = (FbServerType)value;
			}
		}

		public String UserName
		{
			get
			{
				return m_Parameters.UserID;
			}
			set
			{
				m_Parameters.UserID = (value != null ? value : "");
			}
		}

		public String UserPassword
		{
			get
			{
				return m_Parameters.Password;
			}
			set
			{
				m_Parameters.Password = (value != null ? value : "");
			}
		}

		public object Parameters
		{
			get
			{
				// Exposes the wrapped builder itself; FirebirdService.Parameters casts it back to
				// FbConnectionStringBuilder and adopts it.
				return m_Parameters;
			}
		}
	}

	[
	Guid("4637285E-E11C-432B-A052-C1AC470401FA")
	]
	public class FirebirdUserData : MarshalByRefObject, IFirebirdUserData
	{
		/// <summary>
		/// This is created empty by the default constructor or supplied by the caller, and the
		/// UserData getter returns this same object.
		/// </summary>
		private FbUserData m_UserData = null;
		public FirebirdUserData()
		{
			m_UserData = new FbUserData();
		}

		public FirebirdUserData(FbUserData userData)
		{
			m_UserData = userData;
		}

		public FbUserData UserData
		{
			get {
				return m_UserData;
			}
		}

		public String FirstName
		{
			get {
				return m_UserData.FirstName;
			}
			set {
				m_UserData.FirstName = (value != null ? value : "");
			}
		}

		public int GroupID
		{
			get {
				return m_UserData.GroupID;
			}
			set {
				m_UserData.GroupID = value;
			}
		}

		public String GroupName
		{
			get {
				return m_UserData.GroupName;
			}
			set {
				m_UserData.GroupName = (value != null ? value : "");
			}
		}

		public String LastName
		{
			get {
				return m_UserData.LastName;
			}
			set {
				m_UserData.LastName = (value != null ? value : "");
			}
		}

		public String MiddleName
		{
			get {
				return m_UserData.MiddleName;
			}
			set {
				m_UserData.MiddleName = (value != null ? value : "");
			}
		}

		public String RoleName
		{
			get {
				return m_UserData.RoleName;
			}
			set {
				m_UserData.RoleName = (value != null ? value : "");
			}
		}

		public int UserID
		{
			get {
				return m_UserData.UserID;
			}
			set {
				m_UserData.UserID = value;
			}
		}

		public String UserName
		{
			get {
				return m_UserData.UserName;
			}
			set {
				m_UserData.UserName = (value != null ? value : "");
			}
		}

		public String UserPassword
		{
			get {
				return m_UserData.UserPassword;
			}
			set {
				m_UserData.UserPassword = (value != null ? value : "");
			}
		}
	}
}
