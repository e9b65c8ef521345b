/*
 * Pins the proxies' input rules. Null strings are kept as empty, and service parameters map onto
 * the provider's connection string builder. Connection strings are parsed tolerantly, and
 * transaction option bits reach the server. The backup file list has its own rules, and a script
 * or service output answers empty past its end. Checks that need a server use the Server helpers.
 */
using System;
using System.IO;
using FirebirdSql.Data.FirebirdClient;
using FirebirdSql.Data.Isql;
using IxneTro.Data;
using IxneTro.Data.Firebird;
using Xunit;

namespace IxneTro.Data.Firebird.Tests
{
	public class RuleTests
	{
		[Fact]
		public void ServiceParametersKeepEmptyForNullAndFormTheServiceConnectionString()
		{
			FirebirdServiceParameters p = new FirebirdServiceParameters();
			// Null is stored as empty text for both Database and UserName.
			p.Database = null;
			p.UserName = null;
			Assert.Equal("", p.Database);
			Assert.Equal("", p.UserName);
			p.UserName = "ANN";
			p.UserPassword = "pw";
			p.ServerType = (int)FbServerType.Embedded;
			// Parameters exposes the provider's FbConnectionStringBuilder, so each property lands
			// on the matching key.
			FbConnectionStringBuilder b = (FbConnectionStringBuilder)p.Parameters;
			Assert.Equal("ANN", b.UserID);
			Assert.Equal("pw", b.Password);
			Assert.Equal(FbServerType.Embedded, b.ServerType);

			// A service takes the caller's parameters, and every wrapper it hands out edits them.
			FirebirdLog log = new FirebirdLog();
			log.Parameters = p;
			// Parameters hands back a wrapper over the same object, so setting Port through it
			// changes p.
			log.Parameters.Port = 3051;
			Assert.Equal(3051, p.Port);

			FirebirdUserData user = new FirebirdUserData();
			user.FirstName = null;
			Assert.Equal("", user.FirstName);
		}

		[Fact]
		public void ConnectionStringToHashtableSkipsBlankAndKeylessPartsAndRefusesRepeatedKeys()
		{
			FirebirdConnectionProxy c = new FirebirdConnectionProxy();
			string file = Server.File("rules");
			// Empty parts, a part with no key and a bare word are skipped, and spaces around keys
			// and values are trimmed. This string therefore still creates and drops the database.
			string messy = " ; DataSource = " + Server.Host + " ;;=orphan; flag ;User=SYSDBA;Password=" + Server.Password + "; Database = " + file + " ;";
			if (File.Exists(file))
				c.DropDatabase(messy);
			c.CreateDatabase(messy);
			Assert.True(File.Exists(file));
			c.DropDatabase(messy);
			Assert.False(File.Exists(file));
			// User given twice is refused with ArgumentException, and no database file is created.
			Assert.Throws<ArgumentException>(() => c.CreateDatabase(Server.ConnectionString("rules") + ";User=ANN"));
			Assert.False(File.Exists(file));
		}

		[Fact]
		public void TransactionOptionBitsGoToTheServer()
		{
			FirebirdConnectionProxy c = Server.Create("options", "create table t (id integer)");
			FirebirdCommandProxy insert = new FirebirdCommandProxy();
			insert.Connection = c.Connection;
			insert.CommandText = "insert into t values (1)";

			// A Read transaction makes the insert fail with FbException. The write options, given
			// with a name, let the same insert through.
			IDbTransactionProxy read = c.BeginTransactionWithOptions((int)(FbTransactionBehavior.Concurrency | FbTransactionBehavior.Wait | FbTransactionBehavior.Read));
			insert.Transaction = read;
			Assert.Throws<FbException>(() => insert.ExecuteNonQuery());
			read.Rollback();

			IDbTransactionProxy write = c.BeginTransactionWithOptionsAndName((int)(FbTransactionBehavior.ReadCommitted | FbTransactionBehavior.RecVersion | FbTransactionBehavior.NoWait | FbTransactionBehavior.Write), "w");
			insert.Transaction = write;
			Assert.Equal(1, insert.ExecuteNonQuery());
			write.Commit();
			Assert.Equal("1", Server.Scalar(c, "select count(*) from t").ToString());
		}

		[Fact]
		public void BackupFilesRemoveTheFirstMatchAndKeepNoLengthAsZero()
		{
			FirebirdBackup backup = new FirebirdBackup();
			backup.AddBackupFile("A.fbk", 0);
			// Names are kept as given, and each file keeps its own length, with 0 stored as given.
			backup.AddBackupFile("a.fbk", 2048);
			backup.AddBackupFile("B.fbk", 0);
			Assert.Equal(0, backup.GetBackupFileLength(0));
			Assert.Equal(2048, backup.GetBackupFileLength(1));
			// With true, matching is case-sensitive, so b.fbk misses B.fbk and nothing is removed.
			backup.RemoveBackupFile("b.fbk", true);
			Assert.Equal(3, backup.GetBackupFileCount());
			// Ignoring case, only the first match, A.fbk, is removed, so a.fbk moves to index 0.
			backup.RemoveBackupFile("a.FBK", false);
			Assert.Equal(2, backup.GetBackupFileCount());
			Assert.Equal("a.fbk", backup.GetBackupFileName(0));
		}

		[Fact]
		public void ScriptAndServiceOutputAnswerEmptyPastTheirEnd()
		{
			FirebirdScriptProxy script = new FirebirdScriptProxy();
			// An index past the end, even on an empty script, gives empty text.
			Assert.Equal("", script.GetSqlStatement(0));
			script.Parse("select 1 from rdb$database;");
			Assert.Equal("", script.GetSqlStatement(1));
			Assert.Equal((int)SqlStatementType.Select, script.GetSqlStatementType("select 1 from rdb$database"));
			script.Clear();
			Assert.Equal(0, script.GetSqlStatementCount());

			FirebirdLog log = Server.Service(new FirebirdLog(), null);
			log.Start();
			// After Close, GetNextLine returns false and sets the line to empty text.
			log.Close();
			string line;
			Assert.False(log.GetNextLine(out line));
			Assert.Equal("", line);
		}
	}
}
