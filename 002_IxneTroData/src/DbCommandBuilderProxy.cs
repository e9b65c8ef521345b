using System;
using System.Data.Common;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;

namespace IxneTro.Data
{
	/// <summary>
	/// Implementation of IDbCommandBuilderProxy.
	/// </summary>
	[Guid("C7B8BB44-8792-436A-A1E0-D088F573563B")]
	public abstract class DbCommandBuilderProxy: MarshalByRefObject, IDbCommandBuilderProxy 
	{
		// Implementation of IDbCommandBuilderProxy.

		/// <summary>
		/// Holds data adapter object.
		/// </summary>
		public abstract object DataAdapter
		{
			// The type is taken as object so COM callers can pass any provider's adapter; each
			// subclass casts it.
			get;
			set;
		}

		/// <summary>
		/// Holds quote prefix used for quoting sql statement.
		/// </summary>
		public abstract string QuotePrefix
		{
			get;
			set;
		}

		/// <summary>
		/// Holds quote suffix used for quoting sql statement.
		/// </summary>
		public abstract string QuoteSuffix
		{
			get;
			set;
		}

		/// <summary>
		/// Asks DataAdpater and refreshes table schema.
		/// </summary>
		public abstract void RefreshSchema();

		/// <summary>
		/// Returns object used for updating.
		/// </summary>
		public abstract IDbCommandProxy UpdateCommand
		{
			// Commands are built from the adapter's select command; RefreshSchema drops cached
			// schema so they are built again.
			get;
		}

		/// <summary>
		/// Returns object used for inserting.
		/// </summary>
		public abstract IDbCommandProxy InsertCommand
		{
			get;
		}

		/// <summary>
		/// Returns object used for deleting.
		/// </summary>
		public abstract IDbCommandProxy DeleteCommand
		{
			get;
		}

		/// <summary>
		/// Returns Update command.
		/// </summary>
		public abstract string UpdateCommandText
		{
			get;
		}

		/// <summary>
		/// Returns Insert command.
		/// </summary>
		public abstract string InsertCommandText
		{
			get;
		}

		/// <summary>
		/// Returns Delete command.
		/// </summary>
		public abstract string DeleteCommandText
		{
			get;
		}
	}
}
