/*
 * Wraps an OdbcConnection in the DbConnectionProxy base and exposes its ODBC-only details through
 * IOdbcConnectionProxy. Setting EventHandler first detaches the delegates from the connection's
 * StateChange and InfoMessage events. It then stores the new target and attaches the delegates
 * again when the target is non-null, so events reach only the current IDbConnectionEvents object.
 * InfoMessage goes through DoInfoMessage, and StateChange goes to DoStateChange from the base
 * class.
 */
using System;
using System.Data;
using System.Data.Odbc;
using IxneTro.Data; 

namespace IxneTro.Data.Odbc
{ 
	public interface IOdbcConnectionProxy
	{
		String DataSource { get; }
		String Driver { get; }
		String ServerVersion { get; }
		void ReleaseObjectPool();
	}

	public class OdbcConnectionProxy : DbConnectionProxy, IOdbcConnectionProxy
	{
		public OdbcConnectionProxy() : base()
		{
			this.m_DbConnection = new OdbcConnection();
		}

		public override IxneTro.Data.IDbConnectionEvents EventHandler
		{
			set
			{
				// Setting the same handler again returns early, which keeps the delegates from
				// being subscribed twice.
				if(this.m_EventHandler == value)
					return;
				
				if(this.m_EventHandler != null)
				{
					if(this.m_OnStateChange != null)
						((OdbcConnection)this.m_DbConnection).StateChange -= this.m_OnStateChange;
					if(this.m_OnInfoMessage != null)
						((OdbcConnection)this.m_DbConnection).InfoMessage -= (OdbcInfoMessageEventHandler)this.m_OnInfoMessage;
				}

				this.m_EventHandler = value;

				if(this.m_EventHandler != null)
				{
					// The delegates are created once and kept, so the -= above removes the same
					// instances that were added.
					if(this.m_OnStateChange == null)
						this.m_OnStateChange = new System.Data.StateChangeEventHandler(DoStateChange);
					((OdbcConnection)this.m_DbConnection).StateChange += this.m_OnStateChange;
					
					if(this.m_OnInfoMessage == null)
						this.m_OnInfoMessage = new OdbcInfoMessageEventHandler(DoInfoMessage);
					((OdbcConnection)this.m_DbConnection).InfoMessage += (OdbcInfoMessageEventHandler)this.m_OnInfoMessage;

				}
			}
			get
			{
				return this.m_EventHandler;
			}
		}

		public String DataSource
		{
			get
			{
				return ((OdbcConnection)this.m_DbConnection).DataSource;
			}
		}

		public String Driver
		{
			get
			{
				return ((OdbcConnection)this.m_DbConnection).Driver;
			}
		}

		public String ServerVersion
		{
			get
			{
				return ((OdbcConnection)this.m_DbConnection).ServerVersion;
			}
		}


		// OdbcConnection static method
		public void ReleaseObjectPool()
		{
			OdbcConnection.ReleaseObjectPool();
		}


		private void DoInfoMessage(Object sender, System.Data.Odbc.OdbcInfoMessageEventArgs e)
		{
			// The source and number are passed as an empty string and zero, so only the message
			// and the error collection come from the ODBC event.
			if(this.m_EventHandler != null)
				this.m_EventHandler.InfoMessage("", 0, e.Message, e.Errors);
		}
	}
}
