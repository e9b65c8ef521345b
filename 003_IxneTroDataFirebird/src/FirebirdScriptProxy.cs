/*
 * Splits an SQL script into statements with FbScript, keeps them between calls, and runs them as
 * one batch with FbBatchExecution on the FbConnection behind the proxy in Connection. Parse
 * replaces the stored statements, the count and text getters read them, Clear drops them, and
 * Execute runs whatever Parse left. While an IFirebirdScriptEvents sink is set, the start and end
 * of each statement are passed on to it, with Firebird objects wrapped in proxies.
 */
using System;
using System.Data;
using System.Collections.Specialized;
using FirebirdSql.Data.FirebirdClient;
using FirebirdSql.Data.Isql;
using System.Runtime.InteropServices;
using System.IO;

namespace IxneTro.Data.Firebird
{
	[
	Guid("167B7299-340F-4590-859F-3EF42F228583")
	]
	public class FirebirdScriptProxy : MarshalByRefObject, IFirebirdScriptProxy
	{
		public FirebirdScriptProxy()
		{}

		private IDbConnectionProxy m_Connection = null;
		private FbStatementCollection m_SqlStatements = null;
		private IFirebirdScriptEvents m_Events = null;

		public int Parse(String Script)
		{
			// Cleared first, so a Parse that throws leaves no statements from an earlier script.
			m_SqlStatements = null;
			FbScript scr = new FbScript(Script);
			int RetVal = scr.Parse();
			m_SqlStatements = scr.Results;
			return RetVal;
		}
		
		public int GetSqlStatementCount()
		{
			if (m_SqlStatements == null)
				return 0;
			return m_SqlStatements.Count;
		}
		public String GetSqlStatement(int index)
		{
			if (m_SqlStatements == null)
				return "";
			// An index outside 0..Count-1 gives an empty string rather than an exception; with two
			// statements, index 2 returns "".
			if (index < 0 || index >= m_SqlStatements.Count)
				return "";
			return m_SqlStatements[index].Text;
		}
		public void Execute()
		{
			FbBatchExecution exec = null;
			if (m_Connection != null)
				exec = new FbBatchExecution((FirebirdSql.Data.FirebirdClient.FbConnection)m_Connection.Connection);
			else
				exec = new FbBatchExecution(null);
			
			exec.Statements.AddRange(m_SqlStatements);
			EventHandler<CommandExecutingEventArgs> executingHandler = null;
			EventHandler<CommandExecutedEventArgs> executedHandler = null;
			if (m_Events != null)
			{
				executingHandler = new EventHandler<CommandExecutingEventArgs>(DoCommandExecuting);
				executedHandler = new EventHandler<CommandExecutedEventArgs>(DoCommandExecuted);
				exec.CommandExecuting += executingHandler;
				exec.CommandExecuted += executedHandler;
			}
			try
			{
				exec.Execute();
			}
			finally
			{
				// Detached in finally, so the handlers come off the batch whether Execute
				// completes or throws.
				if (executingHandler != null)
					exec.CommandExecuting -= executingHandler;
				if (executedHandler != null)
					exec.CommandExecuted -= executedHandler;
			}
		}
		
		public void Clear()
		{
			m_SqlStatements = null;
		}

		public int GetSqlStatementType(String SqlStatement)
		{
			FbScript scr = new FbScript(SqlStatement);
			scr.Parse();
			// Only the type of the first parsed statement is returned.
			return (int)scr.Results[0].StatementType;
		}

		private void DoCommandExecuting(object sender, CommandExecutingEventArgs e)
		{
			if (m_Events != null)
			{
				IDbCommandProxy cp = null;
				if (e.SqlCommand != null)
					cp = new FirebirdCommandProxy(e.SqlCommand);
				m_Events.CommandExecuting(
					cp,
					(int)e.StatementType);
			}
		}

		private void DoCommandExecuted(object sender, CommandExecutedEventArgs e)
		{
			if (m_Events != null)
			{
				IDataReaderProxy drp = null;
				if (e.DataReader != null)
					drp = new DataReaderProxy(e.DataReader);
				m_Events.CommandExecuted(
					e.CommandText,
					drp,
					(int)e.StatementType);
			}
		}
		
		public IDbConnectionProxy Connection
		{
			get {
				return m_Connection;
			}
			set {
				m_Connection = value;
			}
		}

		public IFirebirdScriptEvents Events
		{
			get {
				return m_Events;
			}
			set {
				m_Events = value;
			}
		}
	}
}
