using System;
using QuotaII.CRM.Interfaces;
using QuotaII.CRM.SpotlightLink;

namespace QuotaIIHost
{
	/// <summary>
	/// Does the QuotaII quoting program's part with the Spotlight connector: logs in with the user,
	/// password, data source and catalog given, then prints the upgrade probe, the customer list and
	/// the customers whose client ids follow (one through GetSingleCustomerData, several through
	/// GetManyCustomerData).
	/// </summary>
	static class Program
	{
		static int Main(string[] args)
		{
			if (args.Length < 4)
			{
				Console.Error.WriteLine("usage: QuotaIIHost.exe user password datasource catalog [clientid ...]");
				return 2;
			}
			CustomerQuery connector = new CustomerQuery();
			if (!connector.Login(args[0], args[1], args[2], args[3]))
			{
				Console.WriteLine("Login failed");
				return 1;
			}
			IQuotaIICRMEnumerator crm = connector;
			Console.WriteLine("IsDatabaseUpgraded: " + connector.IsDatabaseUpgraded());
			Console.WriteLine(crm.GetCustomerList(""));
			string[] ids = new string[args.Length - 4];
			Array.Copy(args, 4, ids, 0, ids.Length);
			if (ids.Length == 1)
				Console.WriteLine(crm.GetSingleCustomerData(ids[0]));
			else if (ids.Length > 1)
				foreach (string customer in crm.GetManyCustomerData(ids))
					Console.WriteLine(customer);
			return 0;
		}
	}
}
