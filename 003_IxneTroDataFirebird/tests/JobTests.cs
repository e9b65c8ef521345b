/*
 * Runs each job of the Firebird proxies against a live server. The jobs are creating and dropping
 * databases, scripts, backup and restore, user administration, server inspection and maintenance,
 * connection states, parameterised commands, transactions with save points, and adapter updates
 * through a command builder. Server holds the shared settings and helpers, and most facts work in
 * their own database file. The sink classes record the events the proxies raise so their content
 * and order can be asserted.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using IxneTro.Data;
using IxneTro.Data.Firebird;
using IxneTro.Data.Firebird.Example;
using Xunit;

// The jobs share one server, and validation clears the provider's connection pools.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace IxneTro.Data.Firebird.Tests
{
	/// <summary>The server that scripts/servers.sh starts, with its settings FB_PASSWORD and FB_DIR.</summary>
	static class Server
	{
		/// <summary>
		/// Each setting can be replaced through the environment; otherwise a local server is
		/// assumed.
		/// </summary>
		public static readonly string Host = Environment.GetEnvironmentVariable("FB_HOST") ?? "127.0.0.1";
		public static readonly string Password = Environment.GetEnvironmentVariable("FB_PASSWORD") ?? "masterkey";
		public static readonly string Dir = Environment.GetEnvironmentVariable("FB_DIR") ?? "/tmp/enterprise-fb";

		/// <summary>
		/// Tests check these paths with File.Exists, which assumes the server writes its files
		/// where the tests can see them.
		/// </summary>
		public static string File(string name) { return Path.Combine(Dir, name + ".fdb"); }

		public static string ConnectionString(string name)
		{
			// Signs in as SYSDBA, the Firebird administrator, which the tests need to create,
			// drop, back up and administer databases.
			return "DataSource=" + Host + ";User=SYSDBA;Password=" + Password + ";Database=" + File(name);
		}

		/// <summary>Creates the database anew with the given statements run, and opens a connection to it.</summary>
		public static FirebirdConnectionProxy Create(string name, params string[] statements)
		{
			FirebirdConnectionProxy c = new FirebirdConnectionProxy();
			// A file left from an earlier run is dropped first, so every Create starts from an
			// empty database.
			if (System.IO.File.Exists(File(name)))
				c.DropDatabase(ConnectionString(name));
			c.CreateDatabase(ConnectionString(name));
			c.ConnectionString = ConnectionString(name);
			c.Open();
			// Statements run in the given order, one ExecuteNonQuery each, on the connection that
			// is then returned open.
			foreach (string s in statements)
				c.ExecuteNonQuery(s);
			return c;
		}

		/// <summary>
		/// Fills the service's Parameters in place and returns the same service, so it can be
		/// created and configured in one expression. A null name leaves Database unset for
		/// server-wide services such as users and the log.
		/// </summary>
		public static T Service<T>(T service, string name) where T : FirebirdService
		{
			IFirebirdServiceParameters p = service.Parameters;
			p.DataSource = Host;
			p.UserName = "SYSDBA";
			p.UserPassword = Password;
			if (name != null)
				p.Database = File(name);
			return service;
		}

		public static string Output(FirebirdService service)
		{
			string line, all = "";
			// Collects the output until GetNextLine reports no more, ending each line with a
			// newline.
			while (service.GetNextLine(out line))
				all += line + "\n";
			return all;
		}

		public static object Scalar(IDbConnectionProxy c, string sql)
		{
			object result;
			c.ExecuteScalar(sql, out result);
			return result;
		}
	}

	public class JobTests
	{
		/// <summary>
		/// Records each statement before and after it runs. For a statement that returns rows, it
		/// also records the first column of the first row.
		/// </summary>
		class ScriptSink : IFirebirdScriptEvents
		{
			public List<string> Log = new List<string>();
			public void CommandExecuting(IDbCommandProxy Command, int StatementType) { Log.Add("executing " + Command.CommandText); }
			public void CommandExecuted(string CommandText, IDataReaderProxy DataReader, int StatementType)
			{
				object v = null;
				if (DataReader != null && DataReader.Read())
					DataReader.GetValue(0, out v);
				Log.Add("executed " + CommandText + (v != null ? " = " + v : ""));
			}
		}

		class ConnectionSink : IDbConnectionEvents
		{
			public List<string> States = new List<string>();
			public void StateChange(int OriginalState, int CurrentState) { States.Add(OriginalState + ">" + CurrentState); }
			public void InfoMessage(string Source, int Code, string Message, System.Collections.ICollection Errors) { }
		}

		class AdapterSink : IDbDataAdapterEvents
		{
			public List<string> Log = new List<string>();
			public void FillError(Exception Errors, ref bool Continue, object Args) { Log.Add("fill error"); }
			/// <summary>
			/// The casts turn the ints into enum names such as Update and Continue, which is the
			/// form the adapter test asserts.
			/// </summary>
			public void RowUpdating(int StatementType, int Status, string DataSetTable, string SourceTable, object Command, object Row, Exception Errors) { Log.Add("updating " + (StatementType)StatementType); }
			public void RowUpdated(int StatementType, int Status, int RecordsAffected, string DataSetTable, string SourceTable, object Command, object Row, Exception Errors) { Log.Add("updated " + (UpdateStatus)Status); }
		}

		[Fact]
		public void CreatesAndDropsADatabase()
		{
			FirebirdConnectionProxy c = Server.Create("f1");
			// rdb$database always has one row, so a count of 1 shows the new database answers.
			Assert.Equal("1", Server.Scalar(c, "select count(*) from rdb$database").ToString());
			c.Close();
			// Clearing the pool releases the attachment that the closed connection left pooled.
			// The drop needs the database free of attachments.
			c.ClearPool();
			c.DropDatabase(Server.ConnectionString("f1"));
			Assert.False(File.Exists(Server.File("f1")));
		}

		[Fact]
		public void ScriptRunsItsStatementsAndReportsToTheSink()
		{
			FirebirdConnectionProxy c = Server.Create("f2");
			FirebirdScriptProxy script = new FirebirdScriptProxy();
			// Parse returns the statement count of 4, with statements split at semicolons. Index 2
			// is the second insert, so numbering starts at zero.
			Assert.Equal(4, script.Parse("create table t (id integer);\ninsert into t values (1);\ninsert into t values (2);\nselect sum(id) from t;"));
			Assert.Equal("insert into t values (2)", script.GetSqlStatement(2).Trim());
			ScriptSink sink = new ScriptSink();
			script.Connection = c;
			script.Events = sink;
			script.Execute();
			// The log has two entries for each of the four statements. The last one carries the
			// select's result, 1 + 2 = 3; newlines are removed from it before comparing.
			Assert.Equal(8, sink.Log.Count);
			Assert.Equal("executing create table t (id integer)", sink.Log[0]);
			Assert.Equal("executed select sum(id) from t = 3", sink.Log[7].Replace("\n", ""));
			Assert.Equal("3", Server.Scalar(c, "select sum(id) from t").ToString());
		}

		[Fact]
		public void BacksUpAndRestoresADatabase()
		{
			// The connection is closed at once because only the database file is needed for the
			// backup.
			Server.Create("f3", "create table t (name varchar(10))", "insert into t values ('kept')").Close();
			string file = Path.Combine(Server.Dir, "f3.fbk");
			FirebirdBackup backup = Server.Service(new FirebirdBackup(), "f3");
			backup.AddBackupFile(file, 0);
			backup.Start();
			Assert.True(File.Exists(file));

			FirebirdRestore restore = Server.Service(new FirebirdRestore(), "f3r");
			restore.AddBackupFile(file, 0);
			// Create together with Replace lets the restore write f3r even when a file of that
			// name already exists.
			restore.Options = (int)(FirebirdSql.Data.Services.FbRestoreFlags.Create | FirebirdSql.Data.Services.FbRestoreFlags.Replace);
			restore.Verbose = true;
			restore.Start();
			// With Verbose set, the restore's progress can be read through GetNextLine, and its
			// closing line shows the restore ran to the end.
			Assert.Contains("finishing, closing, and going home", Server.Output(restore));

			FirebirdConnectionProxy c = new FirebirdConnectionProxy();
			c.ConnectionString = Server.ConnectionString("f3r");
			c.Open();
			Assert.Equal("kept", Server.Scalar(c, "select name from t"));
			c.Close();

			// The same restore object is reused. After ClearBackupFiles, naming a backup that does
			// not exist makes Start throw.
			restore.Verbose = false;
			restore.ClearBackupFiles();
			restore.AddBackupFile(Path.Combine(Server.Dir, "none.fbk"), 0);
			Assert.ThrowsAny<Exception>(() => restore.Start());
		}

		[Fact]
		public void AddsListsModifiesAndDeletesAUser()
		{
			FirebirdSecurity security = Server.Service(new FirebirdSecurity(), null);
			FirebirdUserData user = new FirebirdUserData();
			user.UserName = "IXNETRO_F4";
			user.UserPassword = "first";
			user.FirstName = "Ann";
			// Deletes a user left from an earlier run, so that AddUser does not meet a duplicate.
			if (Array.Exists(security.DisplayUsers(), u => u.UserName == "IXNETRO_F4"))
				security.DeleteUser(user);
			security.AddUser(user);
			Assert.Contains(security.DisplayUsers(), u => u.UserName == "IXNETRO_F4" && u.FirstName == "Ann");
			user.FirstName = "Bea";
			// ModifyUser changes the user named by UserName, and DisplayUser reads that one user
			// back.
			security.ModifyUser(user);
			Assert.Equal("Bea", security.DisplayUser("IXNETRO_F4").FirstName);
			security.DeleteUser(user);
			Assert.DoesNotContain(security.DisplayUsers(), u => u.UserName == "IXNETRO_F4");
		}

		[Fact]
		public void MaintainsAndInspectsTheServer()
		{
			FirebirdConnectionProxy c = Server.Create("f5", "create table t (id integer primary key)");
			FirebirdServerProperties properties = Server.Service(new FirebirdServerProperties(), "f5");
			Assert.Contains("Firebird 3", properties.ServerVersion);
			Assert.Contains(Server.File("f5"), properties.Databases);
			// The test's own open connection counts, so there is at least one.
			Assert.True(properties.ConnectionCount >= 1);
			Assert.True(properties.ServerConfig.DefaultDbCachePages >= 0);
			c.Close();
			// Frees every pool so the closed connection leaves no attachment behind before
			// configuration and validation run.
			c.ClearAllPools();

			FirebirdConfiguration configuration = Server.Service(new FirebirdConfiguration(), "f5");
			configuration.SetSweepInterval(1234);
			FirebirdStatistical statistical = Server.Service(new FirebirdStatistical(), "f5");
			statistical.Options = (int)FirebirdSql.Data.Services.FbStatisticalFlags.HeaderPages;
			statistical.Start();
			// The sweep interval set above is read back from the header-page statistics.
			Assert.Matches(@"Sweep interval:\s+1234", Server.Output(statistical));

			FirebirdValidation validation = Server.Service(new FirebirdValidation(), "f5");
			validation.Options = (int)FirebirdSql.Data.Services.FbValidationFlags.ValidateDatabase;
			validation.Start();
			// Validation's result is read from the server log, not from the validation service's
			// own output.
			FirebirdLog log = Server.Service(new FirebirdLog(), null);
			log.Start();
			Assert.Contains("Validation finished", Server.Output(log));
		}

		[Fact]
		public void ConnectionOpensClosesAndReportsItsStates()
		{
			Server.Create("conn").Close();
			FirebirdConnectionProxy c = new FirebirdConnectionProxy();
			ConnectionSink sink = new ConnectionSink();
			// The sink is attached before Open so that the transitions out of Closed are recorded.
			c.EventHandler = sink;
			c.ConnectionString = Server.ConnectionString("conn");
			c.Open();
			Assert.Contains("Firebird 3", c.ServerVersion);
			c.Close();
			// Closed > Connecting > Open > Closed
			Assert.Equal(new[] { "0>2", "2>1", "1>0" }, sink.States);
		}

		[Fact]
		public void ExamplePrintsRowsThroughTheReaderProxy()
		{
			Server.Create("example", "create table t (id integer, name varchar(10))", "insert into t values (1, 'one')", "insert into t values (2, 'two')").Close();
			StringWriter output = new StringWriter();
			Query.Print(Server.ConnectionString("example"), "select id, name from t order by id", output);
			// Unquoted column names come back upper-cased. Carriage returns are stripped so the
			// check holds with either line ending.
			Assert.Equal("ID\tNAME\n1\tone\n2\ttwo\n", output.ToString().Replace("\r", ""));
		}

		[Fact]
		public void ParameterisedCommandInsertsAndSelects()
		{
			FirebirdConnectionProxy c = Server.Create("param", "create table t (id integer, name varchar(10))");
			FirebirdCommandProxy insert = new FirebirdCommandProxy();
			// Commands take the underlying connection that the proxy exposes, not the proxy
			// itself.
			insert.Connection = c.Connection;
			insert.CommandText = "insert into t values (@id, @name)";
			IDbDataParameterProxy id = insert.CreateAndAddParameter();
			id.ParameterName = "@id";
			id.Value = 7;
			FirebirdDataParameterProxy name = (FirebirdDataParameterProxy)insert.CreateAndAddParameter();
			name.ParameterName = "@name";
			// Only the name parameter is given a Firebird type; the id parameter sets just its
			// name and value.
			name.FbDbType = (int)FirebirdSql.Data.FirebirdClient.FbDbType.VarChar;
			name.Value = "seven";
			Assert.Equal(1, insert.ExecuteNonQuery());

			FirebirdCommandProxy select = new FirebirdCommandProxy();
			select.Connection = c.Connection;
			select.CommandText = "select name from t where id = @id";
			// getParameterProxy fetches the parameter added earlier by its index, so its value can
			// be set after creation.
			select.CreateAndAddParameter().ParameterName = "@id";
			select.getParameterProxy(0).Value = 7;
			object result;
			select.ExecuteScalar(out result);
			Assert.Equal("seven", result);
		}

		[Fact]
		public void TransactionCommitsRetainingAndRollsBackToASavePoint()
		{
			FirebirdConnectionProxy c = Server.Create("tran", "create table t (id integer)");
			FirebirdTransactionProxy t = (FirebirdTransactionProxy)c.BeginTransaction();
			FirebirdCommandProxy insert = new FirebirdCommandProxy();
			insert.Connection = c.Connection;
			insert.Transaction = t;
			insert.CommandText = "insert into t values (1)";
			insert.ExecuteNonQuery();
			// CommitRetaining makes row 1 permanent but keeps the same transaction open for the
			// steps that follow.
			t.CommitRetaining();
			t.Save("two");
			insert.CommandText = "insert into t values (2)";
			insert.ExecuteNonQuery();
			// Rolling back to the save point undoes only row 2. The final Rollback undoes row 3,
			// so the list of ids is 1.
			t.RollbackToSavePoint("two");
			insert.CommandText = "insert into t values (3)";
			insert.ExecuteNonQuery();
			t.Rollback();
			Assert.Equal("1", Server.Scalar(c, "select list(id) from t").ToString());
		}

		[Fact]
		public void AdapterFillsAndUpdatesThroughTheCommandBuilder()
		{
			FirebirdConnectionProxy c = Server.Create("adapter", "create table t (id integer primary key, name varchar(10))", "insert into t values (1, 'one')");
			FirebirdCommandProxy select = new FirebirdCommandProxy();
			select.Connection = c.Connection;
			select.CommandText = "select id, name from t";
			FirebirdDataAdapterProxy adapter = new FirebirdDataAdapterProxy();
			AdapterSink sink = new AdapterSink();
			adapter.EventHandler = sink;
			// The adapter takes the underlying command, and the builder takes the underlying
			// adapter, from whose select it derives its commands.
			adapter.SelectCommand = select.Command;
			FirebirdCommandBuilderProxy builder = new FirebirdCommandBuilderProxy();
			builder.DataAdapter = adapter.DbDataAdapter;
			// The builder quotes the table name, which comes back upper-cased as T.
			Assert.StartsWith("UPDATE \"T\" SET", builder.UpdateCommandText);

			DataTable table = new DataTable();
			adapter.FillTable(table);
			Assert.Equal("one", table.Rows[0]["NAME"]);
			table.Rows[0]["NAME"] = "uno";
			table.Rows.Add(2, "two");
			// One changed row and one added row give 2. The sink sees updating then updated for
			// each, first the update and then the insert.
			Assert.Equal(2, adapter.Update(table));
			Assert.Equal(new[] { "updating Update", "updated Continue", "updating Insert", "updated Continue" }, sink.Log);
			// list() over a subquery ordered by id gives the names in id order.
			Assert.Equal("uno,two", Server.Scalar(c, "select list(name) from (select name from t order by id)").ToString());
		}
	}
}
