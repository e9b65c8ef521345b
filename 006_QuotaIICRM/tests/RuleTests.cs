using System.Data;
using System.Linq;
using System.Xml;
using QuotaII.CRM.SpotlightLink;
using Xunit;

namespace QuotaII.CRM.Tests
{
	/// <summary>The rules the jobs rest on: the token length check, the list's shape, empty answers.</summary>
	public class RuleTests
	{
		/// <summary>A refused login leaves a token too short to count, and the probe then answers false.</summary>
		[Fact]
		public void FailedLoginEndsTheSession()
		{
			CustomerQuery connector = JobTests.Connect();
			Assert.False(connector.Login("spot", "wrong", JobTests.DataSource(), ""));
			Assert.False(connector.IsDatabaseUpgraded());
		}

		[Fact]
		public void CustomerListShape()
		{
			string surname;
			JobTests.NewCustomers(out surname);
			CustomerQuery connector = JobTests.Connect();
			XmlDocument list = new XmlDocument();
			list.LoadXml(connector.GetCustomerList(""));
			Assert.Equal("QuotaIICRMCustomerList", list.DocumentElement.Name);
			Assert.All(list.DocumentElement.ChildNodes.Cast<XmlNode>(), customer =>
			{
				Assert.Equal("customer", customer.Name);
				Assert.Equal(new[] { "uniqueID", "name", "customertype" }, customer.ChildNodes.Cast<XmlNode>().Select(n => n.Name));
				Assert.Equal("0", customer["customertype"].InnerText);
			});
			DataTable table = connector.GetCustomerListAsDataSet("");
			Assert.Equal("QuotaIICRMCustomerList", table.TableName);
			Assert.Equal(new[] { "uniqueID", "name", "customertype" }, table.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
			Assert.Equal(list.DocumentElement.ChildNodes.Count, table.Rows.Count);
			Assert.All(table.Rows.Cast<DataRow>(), row => Assert.Equal(0, row["customertype"]));
		}

		/// <summary>No ids give no customers.</summary>
		[Fact]
		public void EmptyAnswers()
		{
			Assert.Empty(JobTests.Connect().GetManyCustomerData(new string[0]));
		}
	}
}
