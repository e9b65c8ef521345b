using System;
using System.IO;
using IxneTro.Data;

namespace IxneTro.Data.Firebird.Example
{
	/// <summary>
	/// Runs a SELECT through the Firebird connection proxy and prints its rows, tab-separated under a
	/// header line, through the data reader proxy.
	/// Usage: FirebirdQuery "connection string" "select ..."
	/// </summary>
	public static class Query
	{
		public static int Main(string[] args)
		{
			if (args.Length < 2)
			{
				Console.Error.WriteLine("usage: FirebirdQuery \"connection string\" \"select ...\"");
				return 2;
			}
			Print(args[0], args[1], Console.Out);
			return 0;
		}

		public static void Print(string ConnectionString, string Select, TextWriter Output)
		{
			FirebirdConnectionProxy connection = new FirebirdConnectionProxy();
			connection.ConnectionString = ConnectionString;
			connection.Open();
			try
			{
				IDataReaderProxy reader = connection.ExecuteReader(Select, 0);
				string[] fields = new string[reader.FieldCount];
				for (int i = 0; i < fields.Length; i++)
					fields[i] = reader.GetName(i);
				Output.WriteLine(string.Join("\t", fields));
				while (reader.Read())
				{
					for (int i = 0; i < fields.Length; i++)
					{
						object value;
						reader.GetValue(i, out value);
						fields[i] = Convert.ToString(value);
					}
					Output.WriteLine(string.Join("\t", fields));
				}
				reader.Close();
			}
			finally
			{
				connection.Close();
			}
		}
	}
}
