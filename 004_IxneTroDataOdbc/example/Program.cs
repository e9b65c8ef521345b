using System;
using IxneTro.Data;
using IxneTro.Data.Odbc;

namespace IxneTro.Data.Odbc.Example
{
	/// <summary>
	/// Does a COM caller's part for IxneTro.Data.Odbc: creates the connection proxy, then works only
	/// through the generic interfaces, and prints the rows of a SELECT through a data reader proxy.
	/// Usage: OdbcQuery "connection string" "SELECT ..."
	/// </summary>
	public static class Query
	{
		public static int Main(string[] args)
		{
			if (args.Length < 2)
			{
				Console.Error.WriteLine("usage: OdbcQuery \"connection string\" \"SELECT ...\"");
				return 2;
			}
			IDbConnectionProxy connection = new OdbcConnectionProxy();
			connection.ConnectionString = args[0];
			connection.Open();
			try
			{
				IDataReaderProxy reader = connection.ExecuteReader(args[1], 0);
				string[] cells = new string[reader.FieldCount];
				for (int i = 0; i < cells.Length; i++)
					cells[i] = reader.GetName(i);
				Console.WriteLine(String.Join("\t", cells));
				while (reader.Read())
				{
					for (int i = 0; i < cells.Length; i++)
						cells[i] = reader.IsDBNull(i) ? "NULL" : Convert.ToString(reader.get_Item(i));
					Console.WriteLine(String.Join("\t", cells));
				}
				reader.Close();
			}
			finally
			{
				connection.Close();
			}
			return 0;
		}
	}
}
