/*
 * Runs the connector against a live Spotlight database reached over ODBC. DataSource picks the
 * data source name from DB_PORT. Connect logs in with an empty catalog, and NewCustomers uses
 * Spotlight's own services to create two individuals and a company under a random surname. Each
 * test filters by that surname, so it finds only its own rows among whatever the database already
 * holds. The list tests compare the XML and DataTable forms, and the XMLife tests check the order
 * of the answers.
 */
using System;
using System.Data;
using System.Linq;
using System.Xml;
using QuotaII.CRM.Interfaces;
using QuotaII.CRM.SpotlightLink;
using Spotlight.ClientServices.Client;
using Spotlight.UserProfileManager;
using Xunit;

namespace QuotaII.CRM.Tests
{
	/// <summary>
	/// The jobs as QuotaII does them: it creates the Spotlight connector, logs in with a data source
	/// and no catalog, then asks through IQuotaIICRMEnumerator; against 007_Spotlight/db/spotlight.sql.
	/// </summary>
	public class JobTests
	{
		/// <summary>The ODBC data source scripts/servers.sh registers for the server DB_PORT names.</summary>
		internal static string DataSource()
		{
			// An unset DB_PORT or 3306 gives "spotlight", and 3307 gives "spotlight-3307".
			string port = Environment.GetEnvironmentVariable("DB_PORT") ?? "3306";
			return port == "3306" ? "spotlight" : "spotlight-" + port;
		}

		internal static CustomerQuery Connect()
		{
			CustomerQuery connector = new CustomerQuery();
			Assert.True(connector.Login("spot", "spotpass", DataSource(), ""));
			return connector;
		}

		/// <summary>Zed and then Abe under a new surname, and a company by that name, made by Spotlight.</summary>
		internal static string[] NewCustomers(out string surname)
		{
			string token = new SecurityServices().InitialiseToken("spot", "spotpass", DataSource());
			// Eight hex characters from the GUID make the surname unique to the run.
			surname = "Quote" + Guid.NewGuid().ToString("N").Substring(0, 8);
			string zed = "", abe = "";
			// The new client ids come back through ref, with Zed created before Abe.
			Assert.True(new Individual(token, false).CreateIndividual(ref zed, surname, 1, "", First1: "Zed", DateOfBirth: new DateTime(1970, 1, 2), Gender_ID: 1));
			Assert.True(new Individual(token, false).CreateIndividual(ref abe, surname, 1, "", First1: "Abe", DateOfBirth: new DateTime(1980, 3, 4), Gender_ID: 2));
			Assert.NotEqual("", new Company(token, false).CreateCompany2("Acme " + surname, 1, ""));
			return new[] { zed, abe };
		}

		static string FullName(string person)
		{
			XmlDocument document = new XmlDocument();
			document.LoadXml(person);
			XmlElement party = (XmlElement)document.SelectSingleNode("OLifE/Party");
			// For example, this gives "Party_<id> Zed <surname>".
			return party.GetAttribute("id") + " " + party["FullName"].InnerText;
		}

		[Fact]
		public void LoginAndUpgradeProbe()
		{
			// A wrong password answers false instead of throwing.
			Assert.False(new CustomerQuery().Login("spot", "wrong", DataSource(), ""));
			Assert.True(Connect().IsDatabaseUpgraded());
		}

		[Fact]
		public void CustomerListAsXmlAndDataTableWithoutCompaniesByName()
		{
			string surname;
			string[] ids = NewCustomers(out surname);
			CustomerQuery connector = Connect();
			XmlDocument list = new XmlDocument();
			list.LoadXml(((IQuotaIICRMEnumerator)connector).GetCustomerList(""));
			// Abe comes before Zed even though Zed was made first, and the company "Acme
			// <surname>" matches the filter but must not be listed.
			string[] expected = { ids[1] + " Abe " + surname, ids[0] + " Zed " + surname };
			Assert.Equal(expected, list.SelectNodes("QuotaIICRMCustomerList/customer").Cast<XmlElement>()
				.Where(c => c["name"].InnerText.Contains(surname)).Select(c => c["uniqueID"].InnerText + " " + c["name"].InnerText));
			Assert.Equal(expected, connector.GetCustomerListAsDataSet("").Rows.Cast<DataRow>()
				.Where(r => ((string)r["name"]).Contains(surname)).Select(r => r["uniqueID"] + " " + r["name"]));
			// The table returned is the same object the connector keeps in its DataSet under the
			// list's name.
			Assert.Same(connector.GetCustomerListAsDataSet(""), connector.DataSet.Tables["QuotaIICRMCustomerList"]);
		}

		[Fact]
		public void CustomersAsXMLifeInInputOrder()
		{
			string surname;
			string[] ids = NewCustomers(out surname);
			IQuotaIICRMEnumerator crm = Connect();
			string zed = "Party_" + ids[0] + " Zed " + surname, abe = "Party_" + ids[1] + " Abe " + surname;
			Assert.Equal(zed, FullName(crm.GetSingleCustomerData(ids[0])));
			// A repeated id gives a repeated entry, and answers follow the order of the ids.
			Assert.Equal(new[] { abe, zed, abe }, crm.GetManyCustomerData(new[] { ids[1], ids[0], ids[1] }).Select(FullName));
		}
	}
}
