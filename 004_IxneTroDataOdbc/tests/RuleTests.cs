/*
 * Exercises the data proxies' rules and error paths without a database. Fresh connection and
 * command proxies are checked with nothing behind them. A shared helper, Table, builds a small
 * two-column item table that the navigator, type-code and sink tests work on. The column-list test
 * builds its own table so it can try primary keys, constraints and relations on an empty schema.
 * The sink test borrows the event recorder from JobTests.
 */
using System;
using System.Data;
using System.Reflection;
using IxneTro.Data;
using Xunit;

namespace IxneTro.Data.Tests
{
	/// <summary>
	/// The rules and error paths the jobs rest on: answers without a connection or command,
	/// navigator bounds, column lists and type codes, and the sink swap.
	/// </summary>
	public class RuleTests
	{
		[Fact]
		public void WithoutConnectionOrCommandGettersAnswerDefaultsAndWorkFails()
		{
			// A proxy made with no connection answers empty or closed from its getters, and every
			// action in the list, the ConnectionString setter included, fails with the same
			// message.
			DbConnectionProxy connection = new DbConnectionProxy();
			Assert.Null(connection.Connection);
			Assert.Equal("", connection.ConnectionString);
			Assert.Equal("", connection.Database);
			Assert.Equal((int)ConnectionState.Closed, connection.State);
			foreach (Action work in new Action[] { connection.Open, connection.Close, () => connection.ExecuteNonQuery("SELECT 1"),
				() => connection.BeginTransaction(), () => connection.ConnectionString = "DSN=x" })
				Assert.Equal("Connection is not available.", Assert.Throws<Exception>(work).Message);

			DbCommandProxy command = new DbCommandProxy();
			Assert.Equal("", command.CommandText);
			Assert.Equal((int)CommandType.Text, command.CommandType);
			Assert.Equal("Command is not available.", Assert.Throws<Exception>(() => command.ExecuteNonQuery()).Message);
			// With no command, ExecuteNonQuery gives a message, while this test expects
			// ExecuteDataReader to fail with a NullReferenceException.
			Assert.Throws<NullReferenceException>(() => command.ExecuteDataReader(0));
			// Its finalizer, run here as a collection would run it, must not throw without a sink.
			GC.SuppressFinalize(connection);
			// SuppressFinalize runs first so the collector does not finalize the object a second
			// time; the protected Finalize is reached through the NonPublic and Instance binding
			// flags.
			typeof(DbConnectionProxy).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(connection, null);
		}

		/// <summary>
		/// Adds rows straight to the underlying DataTable, with ids counting from 1, so
		/// Table("Bolt", "Nut", "Gear") holds ids 1, 2 and 3 at records 0 to 2.
		/// </summary>
		static IDataTableProxy Table(params string[] names)
		{
			IDataTableProxy table = new DataSetProxy().AddTable("item");
			table.AddColumn("id", (int)TypeCode.Int32);
			table.AddColumn("name", (int)TypeCode.String);
			for (int i = 0; i < names.Length; i++)
				((DataTable)table.Table).Rows.Add(i + 1, names[i]);
			return table;
		}

		[Fact]
		public void NavigatorsStayInBounds()
		{
			IDataTableProxy table = Table("Bolt", "Nut", "Gear");
			// The same bounds checks run on the table itself and on a DataViewProxy over it.
			foreach (IDataNavigator rows in new IDataNavigator[] { (IDataNavigator)table, new DataViewProxy(table.Table, true) })
			{
				rows.MoveLast();
				// With three rows, MoveNext(0) from record 2 goes past the end: EOF with RecordNo
				// -1. MovePrev(0) then returns to record 2, MovePrev(5) runs off the front to -1
				// again, and setting RecordNo to 3, one past the last index, gives EOF.
				rows.MoveNext(0);
				Assert.True(rows.EOF);
				Assert.Equal(-1, rows.RecordNo);
				rows.MovePrev(0);
				Assert.Equal(2, rows.RecordNo);
				rows.MovePrev(5);
				Assert.Equal(-1, rows.RecordNo);
				rows.RecordNo = 3;
				Assert.True(rows.EOF);

				// At EOF, reads answer null and report a null column, but writes and deletes
				// throw.
				object value;
				rows.get_ColumnValue(0, out value);
				Assert.Null(value);
				Assert.True(rows.IsColumnNull(0));
				Assert.Throws<Exception>(() => rows.set_ColumnValue(0, 1));
				Assert.Throws<Exception>(() => rows.DeleteRow());
				// A bookmark above the int range must answer false rather than throw.
				Assert.False(rows.MoveToBookmark(1L << 32));

				// Only columns 0 and 1 exist, so reading column 2 gives null while writing it, or
				// testing column -1, throws ArgumentException.
				rows.MoveFirst();
				rows.get_ColumnValue(2, out value);
				Assert.Null(value);
				Assert.Throws<ArgumentException>(() => rows.set_ColumnValue(2, 1));
				Assert.Throws<ArgumentException>(() => rows.IsColumnNull(-1));
				// Two names with only one value is rejected, as is a column the table lacks.
				Assert.Throws<ArgumentException>(() => rows.LocateValues("id;name", new object[] { 1 }, true, false, true));
				Assert.Throws<ArgumentException>(() => rows.Locate("price", 1, true, false, true));
			}
			// With no rows, MoveFirst lands at EOF straight away.
			IDataNavigator empty = (IDataNavigator)Table();
			empty.MoveFirst();
			Assert.True(empty.EOF);
		}

		[Fact]
		public void ColumnListsResolveEveryNameOrFail()
		{
			IDataSetProxy data = new DataSetProxy();
			IDataTableProxy table = data.AddTable("item");
			table.AddColumn("id", (int)TypeCode.Int32);
			table.AddColumn("name", (int)TypeCode.String);
			// Column lists are separated by semicolons, and an empty string clears the key.
			table.PrimaryKey = "id;name";
			Assert.Equal("id;name", table.PrimaryKey);
			table.PrimaryKey = "";
			Assert.Equal("", table.PrimaryKey);
			// Names are not trimmed, so the space before "name" makes the list fail.
			Assert.Throws<ArgumentException>(() => table.PrimaryKey = "id; name");
			Assert.Throws<ArgumentException>(() => table.AddUniqueConstraint("u", "id;price", false));
			// A foreign key to the table "owner", which is not in the set, throws
			// ArgumentNullException, while a relation to that table throws ArgumentException.
			Assert.Throws<ArgumentNullException>(() => table.AddForeignKeyConstraint("f", "owner", "id", "id", 0, 0, 0));
			Assert.Throws<ArgumentException>(() => data.AddRelation("r", "item", "owner", "id", "id", false, false));
			// None of the failed calls leaves a constraint behind, and neither does the cleared
			// key.
			Assert.Equal(0, table.ConstraintCount);
		}

		[Fact]
		public void TypeCodesMapBothWaysAndRejectUnknownCodes()
		{
			IDataTableProxy table = Table();
			// Codes 101 and 102 map to Guid and byte[], and reading the column back gives 102
			// again.
			Assert.Equal(typeof(Guid), table.AddColumn("key", 101).DataType);
			Assert.Equal(typeof(byte[]), table.AddColumn("blob", 102).DataType);
			// Char[] reports the String code and TimeSpan reports Object.
			Assert.Equal((int)TypeCode.String, table.AddColumn2("chars", "System.Char[]").DataTypeCode);
			Assert.Equal((int)TypeCode.Object, table.AddColumn2("span", "System.TimeSpan").DataTypeCode);
			Assert.Equal(102, table.get_ColumnByName("blob").DataTypeCode);
			// DBNull and Empty are rejected whether they come through AddColumn or the
			// DataTypeCode setter.
			Assert.Throws<ArgumentException>(() => table.AddColumn("none", (int)TypeCode.DBNull));
			Assert.Throws<ArgumentException>(() => table.get_Column(0).DataTypeCode = (int)TypeCode.Empty);
		}

		[Fact]
		public void SinkIsAttachedOnceAndDetachedByNull()
		{
			JobTests.Sink sink = new JobTests.Sink();
			IDataTableProxy table = Table("Bolt");
			// Assigning the same sink twice registers it only once, so one change logs a single
			// ColumnChanged entry.
			table.EventHandler = sink;
			table.EventHandler = sink;
			((DataTable)table.Table).Rows[0]["name"] = "Nut";
			Assert.Single(sink.Log.FindAll(s => s.StartsWith("ColumnChanged ")));
			// Null detaches the sink, so the second change adds no entry and the count stays at
			// one.
			table.EventHandler = null;
			((DataTable)table.Table).Rows[0]["name"] = "Gear";
			Assert.Single(sink.Log.FindAll(s => s.StartsWith("ColumnChanged ")));
		}
	}
}
