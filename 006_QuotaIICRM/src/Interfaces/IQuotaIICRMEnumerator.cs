/*
 * Interface for listing customers and fetching one or many customers' data.
 */
namespace QuotaII.CRM.Interfaces
{
	public interface IQuotaIICRMEnumerator
	{
		string GetCustomerList( string aFilter);

		string GetSingleCustomerData( string aClientID);

		string[] GetManyCustomerData( string[] aClientID);
	}
}
