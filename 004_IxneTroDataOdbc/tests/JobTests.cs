/*
 * Exercises the ODBC proxies as a COM caller would, against a MariaDB database reached over ODBC.
 * It covers reading, commands and stored procedures, transactions, adapter write-back, DataSet
 * building, XML round trips, navigation over tables and views, events and schema metadata. Open
 * and Command build the proxies, and Rows flattens a reader to text. Adapter pairs an adapter with
 * a command builder and keeps their proxies alive in Held. Facts that change data reset their
 * tables first, since they share one database.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using IxneTro.Data;
using IxneTro.Data.Odbc;
using Xunit;

// The jobs share one server; one test class at a time, as in 003 and 007.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace IxneTro.Data.Tests
{
	/// <summary>
	/// The jobs as a COM caller does them: it creates the ODBC proxies and then works through the
	/// generic interfaces, against the MariaDB database of 004_IxneTroDataOdbc/db/ixnetro.sql.
	/// </summary>
	public class JobTests
	{
		/// <summary>IXNETRO_ODBC may point the tests at another server.</summary>
		internal static readonly string ConnectionString = Environment.GetEnvironmentVariable("IXNETRO_ODBC")
			?? "Driver={MariaDB Unicode};Server=127.0.0.1;Port=3306;Database=ixnetro;Uid=ixnetro;Pwd=ixnetro";

		/// <summary>
		/// The sink is attached before Open so that the opening's state change is reported.
		/// </summary>
		static IDbConnectionProxy Open(IDbConnectionEvents sink = null)
		{
			IDbConnectionProxy connection = new OdbcConnectionProxy();
			connection.EventHandler = sink;
			connection.ConnectionString = ConnectionString;
			connection.Open();
			return connection;
		}

		static IDbCommandProxy Command(IDbConnectionProxy connection, string text)
		{
			IDbCommandProxy command = new OdbcCommandProxy();
			// The command takes the connection the proxy wraps, not the proxy itself.
			command.Connection = connection.Connection;
			command.CommandText = text;
			return command;
		}

		/// <summary>
		/// Joins each row's values with colons and the rows with spaces, then closes the reader.
		/// For example, rows (1, Bolt) and (2, Nut) give "1:Bolt 2:Nut".
		/// </summary>
		static string Rows(IDataReaderProxy reader)
		{
			List<string> rows = new List<string>();
			object[] values = new object[reader.FieldCount];
			while (reader.Read())
			{
				// One array sized to FieldCount is refilled for every row.
				reader.GetValues(values);
				rows.Add(String.Join(":", values));
			}
			reader.Close();
			return String.Join(" ", rows);
		}

		/// <summary>
		/// An adapter over the select, with a command builder for its changes. Like a COM caller, the
		/// test holds the proxies it hands on: a collected command proxy disposes its command.
		/// </summary>
		static IDbDataAdapterProxy Adapter(IDbConnectionProxy connection, string select)
		{
			IDbDataAdapterProxy adapter = new OdbcDataAdapterProxy();
			IDbCommandProxy command = Command(connection, select);
			adapter.SelectCommand = command.Command;
			IDbCommandBuilderProxy builder = new OdbcCommandBuilderProxy();
			builder.DataAdapter = adapter.DbDataAdapter;
			// Held is static and only grows, so every command and builder proxy stays reachable
			// for the whole run. The lock guards the shared list.
			lock (Held)
				Held.Add(new object[] { command, builder });
			return adapter;
		}
		static readonly List<object> Held = new List<object>();

		[Fact]
		public void OpensAndReadsRowsThroughAReader()
		{
			IDbConnectionProxy connection = Open();
			Assert.Equal((int)ConnectionState.Open, connection.State);
			Assert.Equal("ixnetro", connection.Database);
			// The prices keep their two decimal places when String.Join formats them.
			Assert.Equal("1:Bolt:0.25 2:Nut:0.10 3:Gear:12.50", Rows(connection.ExecuteReader("SELECT id, name, price FROM item ORDER BY id", 0)));
			object count;
			connection.ExecuteScalar("SELECT COUNT(*) FROM item", out count);
			// Converting to Int64 keeps the check independent of the integer type the driver
			// returns for COUNT(*).
			Assert.Equal(3L, Convert.ToInt64(count));
			connection.Close();
			Assert.Equal((int)ConnectionState.Closed, connection.State);
		}

		[Fact]
		public void RunsAParameterisedCommandAndAStoredProcedure()
		{
			IDbConnectionProxy connection = Open();
			IDbCommandProxy command = Command(connection, "SELECT name FROM item WHERE price > ? ORDER BY id");
			// ODBC parameters are positional question marks. With the value 1, only Gear at 12.50
			// is priced above it.
			command.CreateAndAddParameter().Value = 1m;
			Assert.Equal("Gear", Rows(command.ExecuteDataReader(0)));

			// The same command and parameter now call the stored procedure through the ODBC call
			// escape. With 0.2, Bolt at 0.25 and Gear come back as id and name, while Nut at 0.10
			// does not.
			command.CommandText = "{call items_above(?)}";
			command.getParameterProxy(0).Value = 0.2m;
			Assert.Equal("1:Bolt 3:Gear", Rows(command.ExecuteDataReader(0)));
			connection.Close();
		}

		[Fact]
		public void CommitsAndRollsBackATransaction()
		{
			IDbConnectionProxy connection = Open();
			// Clears the table so that the final check sees only this fact's rows.
			connection.ExecuteNonQuery("DELETE FROM journal");
			IDbCommandProxy insert = Command(connection, "INSERT INTO journal VALUES (?)");
			IDbDataParameterProxy id = insert.CreateAndAddParameter();

			IDbTransactionProxy transaction = connection.BeginTransaction();
			// The transaction must be assigned to the command before it runs, and the same is done
			// again for the second transaction.
			insert.Transaction = transaction;
			id.Value = 1;
			Assert.Equal(1, insert.ExecuteNonQuery());
			transaction.Commit();

			transaction = connection.BeginTransactionWithIsoLevel((int)IsolationLevel.ReadCommitted);
			insert.Transaction = transaction;
			id.Value = 2;
			insert.ExecuteNonQuery();
			// Rolling back removes the insert of 2, so only 1 remains in the journal.
			transaction.Rollback();

			Assert.Equal("1", Rows(connection.ExecuteReader("SELECT id FROM journal", 0)));
			connection.Close();
		}

		[Fact]
		public void FillsEditsAndWritesBackThroughTheCommandBuilder()
		{
			IDbConnectionProxy connection = Open();
			// Puts stock back to its known rows before they are edited.
			connection.ExecuteNonQuery("{call reset_stock()}");
			IDbDataAdapterProxy adapter = Adapter(connection, "SELECT id, name, qty FROM stock ORDER BY id");
			IDataSetProxy data = new DataSetProxy();
			adapter.FillDataSetWithSrcTable(data.DataSet, "stock");

			IDataTableProxy table = data.get_TableByName("stock");
			IDataNavigator rows = new DataViewProxy(table.Table, false);
			rows.MoveFirst();
			// Column 2 is qty. The first row's qty becomes 50, the second row is deleted, and a
			// new row 3 is added: three changes for Update.
			rows.set_ColumnValue(2, 50);
			rows.MoveNext(0);
			rows.DeleteRow();
			rows.AddRow();
			rows.set_ColumnValue(0, 3);
			rows.set_ColumnValue(1, "Gear");
			rows.set_ColumnValue(2, 1);
			rows.EndEditRow();
			// Update returns 3, one each for the update, the delete and the insert.
			Assert.Equal(3, adapter.Update(table.Table));

			Assert.Equal("1:Bolt:50 3:Gear:1", Rows(connection.ExecuteReader("SELECT id, name, qty FROM stock ORDER BY id", 0)));
			connection.Close();

			// A collected proxy over the table's default view leaves that view to its other users.
			// Its finalizer is run here, as a collection would run it, without finalizing the
			// other tests' ODBC objects on the finalizer thread.
			DataViewProxy released = new DataViewProxy(table.Table, false);
			released.MoveFirst();
			// Finalize is protected, so reflection calls it. SuppressFinalize first stops the
			// collector from running it a second time.
			GC.SuppressFinalize(released);
			typeof(DataViewProxy).GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(released, null);
			((DataTable)table.Table).Rows.Add(4, "Cog", 2);
			// The default view still follows the table after the proxy is finalized. Rows 1 and 3
			// plus the new row 4 make three.
			Assert.Equal(3, ((DataTable)table.Table).DefaultView.Count);
		}

		[Fact]
		public void BuildsADataSetWithKeysConstraintsRelationsMergeAndClone()
		{
			IDataSetProxy data = new DataSetProxy();
			IDataTableProxy customer = data.AddTable("customer");
			customer.AddColumn("id", (int)TypeCode.Int32);
			customer.AddColumn("name", (int)TypeCode.String);
			// PrimaryKey is set and read as column names in text.
			customer.PrimaryKey = "id";
			IDataTableProxy order = data.AddTable("order");
			order.AddColumn("id", (int)TypeCode.Int32);
			order.AddColumn("customer", (int)TypeCode.Int32);
			Assert.Equal("id", order.AddUniqueConstraint("order_id", "id", false).Columns);
			// The arguments are name, child column, parent column and parent table, then the
			// accept/reject rule, the delete rule SetNull and the update rule Cascade; the delete
			// at the end shows SetNull.
			IForeignKeyConstraintProxy key = order.AddForeignKeyConstraint("order_customer", "customer", "id", "customer",
				(int)AcceptRejectRule.None, (int)Rule.SetNull, (int)Rule.Cascade);
			Assert.Equal("customer", key.RelatedTable);
			Assert.Equal(ConstraintType.ctForeignKey, key.ConstraintType);
			Assert.Equal(ConstraintType.ctUnique, order.get_ConstraintByName("order_id").ConstraintType);
			IDataRelationProxy relation = data.AddRelation("customer_orders", "customer", "order", "id", "customer", false, false);
			Assert.Equal("customer", relation.ChildColumns);
			// Before any row is added, GetChanges gives null for both the set and the table.
			Assert.Null(data.GetChanges());
			Assert.Null(customer.GetChanges());

			DataTable customers = (DataTable)customer.Table, orders = (DataTable)order.Table;
			customers.Rows.Add(1, "Ann");
			orders.Rows.Add(10, 1);
			// Customer 2 does not exist, so the foreign key refuses the row. A second order 10
			// breaks the unique id.
			Assert.Throws<InvalidConstraintException>(() => orders.Rows.Add(11, 2));
			Assert.Throws<ConstraintException>(() => orders.Rows.Add(10, 1));
			Assert.Single(customers.Rows[0].GetChildRows("customer_orders"));

			// Clone copies the tables and the relation but no rows.
			IDataSetProxy copy = data.Clone();
			Assert.Equal(2, copy.TableCount);
			Assert.Equal(1, copy.RelationCount);
			Assert.Equal(0, ((DataSet)copy.DataSet).Tables["customer"].Rows.Count);
			((DataSet)copy.DataSet).Tables["customer"].Rows.Add(2, "Bob");
			// Merging with MissingSchemaAction.Add brings the clone's new customer into the
			// original, giving two customers.
			data.Merge(copy.DataSet, false, (int)MissingSchemaAction.Add);
			Assert.Equal(2, customers.Rows.Count);

			// Deleting the parent applies the delete rule SetNull to its order.
			customers.Rows[0].Delete();
			Assert.Equal(DBNull.Value, orders.Rows[0]["customer"]);
		}

		[Fact]
		public void WritesXmlAndReadsItBack()
		{
			IDataSetProxy data = new DataSetProxy();
			IDataTableProxy table = data.AddTable("item");
			table.AddColumn("id", (int)TypeCode.Int32);
			table.AddColumn("name", (int)TypeCode.String);
			((DataTable)table.Table).Rows.Add(1, "Bolt");
			((DataTable)table.Table).Rows.Add(2, "Nut & Gear");

			IDataSetProxy back = new DataSetProxy();
			// The schema is read first, and the id column comes back typed as int.
			back.ReadXmlSchemaFromStream(data.WriteXmlSchemaToStream());
			back.ReadXmlFromStream(data.WriteXmlToStream());
			DataTable read = ((DataSet)back.DataSet).Tables["item"];
			Assert.Equal(typeof(int), read.Columns["id"].DataType);
			Assert.Equal("Nut & Gear", read.Rows[1]["name"]);
			string xml;
			back.GetXml(out xml);
			// GetXml returns the data as XML text with the ampersand escaped.
			Assert.Contains("<name>Nut &amp; Gear</name>", xml);
		}

		[Fact]
		public void MovesThroughAndEditsATableWithTheNavigator()
		{
			IDataTableProxy table = new DataSetProxy().AddTable("item");
			table.AddColumn("id", (int)TypeCode.Int32);
			table.AddColumn("name", (int)TypeCode.String);
			// A table proxy also serves as a navigator over its own rows.
			IDataNavigator rows = (IDataNavigator)table;
			foreach (string name in new string[] { "Bolt", "Nut", "Gear", "Cog" })
			{
				rows.AddRow();
				// RecordCount does not yet include the row being added, so the four ids run from 1
				// to 4.
				rows.set_ColumnValue(0, rows.RecordCount + 1);
				rows.set_ColumnValue(1, name);
				rows.EndEditRow();
			}
			// RecordNo is zero-based and stays on the last added row.
			Assert.Equal(3, rows.RecordNo);

			rows.MoveFirst();
			// MoveNext(1) goes from record 0 to record 2. MovePrev(0) then steps back one, to
			// record 1 (Nut), where the bookmark is taken.
			rows.MoveNext(1);
			Assert.Equal(2, rows.RecordNo);
			rows.MovePrev(0);
			long bookmark = rows.Bookmark;
			rows.MoveLast();
			Assert.True(rows.MoveToBookmark(bookmark));
			object value;
			rows.get_ColumnValue(1, out value);
			Assert.Equal("Nut", value);

			// GEAR matches Gear at record 2 with only the last flag set. C matches Cog as a prefix
			// with the first two flags set.
			Assert.True(rows.Locate("name", "GEAR", false, false, true));
			Assert.Equal(2, rows.RecordNo);
			Assert.True(rows.Locate("name", "C", true, true, false));
			// Deleting the last row leaves the cursor past the end, so EOF is true.
			rows.DeleteRow();
			Assert.True(rows.EOF);
			rows.MoveLast();
			rows.set_ColumnValue(1, DBNull.Value);
			Assert.True(rows.IsColumnNull(1));

			List<object> ids = new List<object>();
			// RowEnumBegin, RowEnumNext and RowEnumEnd visit every row, giving ids 1, 2 and 3 once
			// Cog is gone.
			rows.RowEnumBegin();
			while (rows.RowEnumNext())
			{
				rows.get_ColumnValue(0, out value);
				ids.Add(value);
			}
			rows.RowEnumEnd();
			Assert.Equal(new object[] { 1, 2, 3 }, ids);

			// Locate still works while an added row is open and not yet ended.
			rows.AddRow();
			Assert.True(rows.Locate("name", "Nut", true, false, false));
		}

		[Fact]
		public void SortsFiltersAndFindsInADataView()
		{
			IDbConnectionProxy connection = Open();
			IDataSetProxy data = new DataSetProxy();
			Adapter(connection, "SELECT id, name, price FROM item").FillDataSetWithSrcTable(data.DataSet, "item");
			connection.Close();

			// This constructor takes the set and a table name. Sorting by name puts Bolt first.
			DataViewProxy view = new DataViewProxy(data.DataSet, "item", true);
			view.Sort = "name";
			view.MoveFirst();
			object value;
			view.get_ColumnValue(1, out value);
			Assert.Equal("Bolt", value);
			// Seek searches the sort column. In name order Bolt, Gear, Nut, the match is at
			// position 2.
			Assert.True(view.Seek("Nut"));
			Assert.Equal(2, view.RecordNo);
			Assert.False(view.Seek("Washer"));

			view.RowFilter = "price > 1";
			// Only Gear costs more than 1, so the filter leaves one record.
			Assert.Equal(1, view.RecordCount);
			view.MoveFirst();
			view.get_ColumnValue(1, out value);
			Assert.Equal("Gear", value);

			view.AddRow();
			// Cancelling the added row leaves the filtered view unchanged, so Locate still finds
			// Gear.
			view.CancelEditRow();
			Assert.True(view.Locate("name", "Gear", true, false, false));
		}

		/// <summary>A caller's sink for every event interface; it logs what reaches it.</summary>
		internal class Sink : IDbConnectionEvents, IDbDataAdapterEvents, IDataSetEvents, IDataTableEvents, IDataViewEvents
		{
			public List<string> Log = new List<string>();
			/// <summary>
			/// Joins the event name and its arguments with spaces, the same form the expected
			/// strings in EventsReachTheCallersSink use.
			/// </summary>
			void Add(params object[] parts) { Log.Add(String.Join(" ", parts)); }
			public void StateChange(int OriginalState, int CurrentState) { Add("StateChange", OriginalState, CurrentState); }
			public void InfoMessage(string Source, int Code, string Message, System.Collections.ICollection Errors) { Add("InfoMessage", Message); }
			public void FillError(Exception Errors, ref bool Continue, object Args) { Add("FillError"); }
			public void RowUpdating(int StatementType, int Status, string DataSetTable, string SourceTable, object Command, object Row, Exception Errors) { Add("RowUpdating", StatementType, DataSetTable); }
			public void RowUpdated(int StatementType, int Status, int RecordsAffected, string DataSetTable, string SourceTable, object Command, object Row, Exception Errors) { Add("RowUpdated", StatementType, RecordsAffected); }
			public void MergeFailed(string Conflict, string TableName) { Add("MergeFailed", TableName); }
			public void TablesChanging(int Action, string TableName) { Add("TablesChanging", Action, TableName); }
			public void TablesChanged(int Action, string TableName) { Add("TablesChanged", Action, TableName); }
			public void RelationsChanged(int Action, string RelationName) { Add("RelationsChanged", Action, RelationName); }
			public void ColumnChanging(string ColumnName, ref object ProposedValue, object Row) { Add("ColumnChanging", ColumnName, ProposedValue); }
			public void ColumnChanged(string ColumnName, ref object ProposedValue, object Row) { Add("ColumnChanged", ColumnName, ProposedValue); }
			public void RowChanging(int Action, object Row) { Add("RowChanging", Action); }
			public void RowChanged(int Action, object Row) { Add("RowChanged", Action); }
			public void RowDeleting(int Action, object Row) { Add("RowDeleting", Action); }
			public void RowDeleted(int Action, object Row) { Add("RowDeleted", Action); }
			public void ColumnsChanged(int Action, string ColumnName) { Add("ColumnsChanged", Action, ColumnName); }
			public void ConstraintsChanged(int Action, string ConstraintName) { Add("ConstraintsChanged", Action, ConstraintName); }
			public void ChildRelationsChanged(int Action, string RelationName) { Add("ChildRelationsChanged", Action, RelationName); }
			public void ParentRelationsChanged(int Action, string RelationName) { Add("ParentRelationsChanged", Action, RelationName); }
			/// <summary>
			/// Logs the new index, not the old one.
			/// </summary>
			public void ListChanged(int ListChangedType, int OldIndex, int NewIndex) { Add("ListChanged", ListChangedType, NewIndex); }
		}

		[Fact]
		public void EventsReachTheCallersSink()
		{
			Sink sink = new Sink();
			IDbConnectionProxy connection = Open(sink);
			connection.ExecuteNonQuery("{call reset_stock()}");
			IDbDataAdapterProxy adapter = Adapter(connection, "SELECT id, name, qty FROM stock");
			// Each proxy gets its own EventHandler, and only events from proxies given the sink
			// reach the log.
			adapter.EventHandler = sink;
			IDataSetProxy data = new DataSetProxy();
			data.EventHandler = sink;
			adapter.FillDataSetWithSrcTable(data.DataSet, "stock");
			IDataTableProxy stock = data.get_TableByName("stock");
			stock.EventHandler = sink;
			DataViewProxy view = new DataViewProxy(stock.Table, true);
			view.EventHandler = sink;

			view.MoveFirst();
			view.set_ColumnValue(2, 9);
			Assert.Equal(1, adapter.Update(stock.Table));
			connection.Close();
			IDataTableProxy part = data.AddTable("part");
			part.EventHandler = sink;
			part.AddColumn("stock", (int)TypeCode.Int32);
			part.AddUniqueConstraint("part_stock", "stock", false);
			data.AddRelation("stock_parts", "stock", "part", "id", "stock", false, false);

			// Contains checks each expected entry without fixing the order or excluding other
			// entries. For example, "StateChange 0 1" is Closed to Open, and "RowUpdating 2" is a
			// StatementType.Update.
			foreach (string expected in new string[] {
				"StateChange 0 1", "StateChange 1 0", "TablesChanging 1 stock", "TablesChanged 1 stock",
				"ColumnChanging qty 9", "ColumnChanged qty 9", "RowChanged 2", "ListChanged 4 0",
				"RowUpdating 2 stock", "RowUpdated 2 1", "ColumnsChanged 1 stock", "ConstraintsChanged 1 part_stock",
				"RelationsChanged 1 stock_parts", "ChildRelationsChanged 1 stock_parts", "ParentRelationsChanged 1 stock_parts" })
				Assert.Contains(expected, sink.Log);
		}

		[Fact]
		public void ReadsSchemaAndColumnMetadata()
		{
			IDbConnectionProxy connection = Open();
			// KeyInfo asks the reader to add key information to its schema table.
			IDataReaderProxy reader = connection.ExecuteReader("SELECT id, name, price FROM item", (int)CommandBehavior.KeyInfo);
			Assert.Equal((int)TypeCode.Int32, reader.GetFieldTypeCode(0));
			Assert.Equal(2, reader.GetOrdinal("price"));
			DataTable schema = (DataTable)reader.GetSchemaTable();
			Assert.Equal("name", schema.Rows[1]["ColumnName"]);
			Assert.Equal(typeof(string), schema.Rows[1]["DataType"]);
			reader.Close();

			IDataSetProxy data = new DataSetProxy();
			// FillSchema with SchemaType.Source adds only the table's schema: the key comes back
			// as column names in text, and column types as TypeCode values.
			Adapter(connection, "SELECT id, name, price FROM item").FillSchema(data.DataSet, (int)SchemaType.Source);
			connection.Close();
			IDataTableProxy table = data.get_Table(0);
			Assert.Equal("id", table.PrimaryKey);
			Assert.Equal((int)TypeCode.Decimal, table.get_ColumnByName("price").DataTypeCode);
			// The filled schema reports the name column as not allowing nulls.
			Assert.False(table.get_Column(1).AllowDBNull);
		}
	}
}
