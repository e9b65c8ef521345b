/*
 * Supplies an internal ExtractData class and a remotable CustomerQuery implementing the customer
 * enumerator interface. Each method here returns a fixed value: an empty string from the text
 * methods, and null from the batch lookup.
 */
using System;
using System.Xml.Serialization;
using System.Data.OleDb;

namespace QuotaII.CRM.ProPlannerLink
{
    class ExtractData
    {
        public ExtractData()
        {
        }

        public string ExtractClientData(string input)
        {
            return String.Empty;
        }
    }
	public class CustomerQuery : MarshalByRefObject, Interfaces.IQuotaIICRMEnumerator
	{
		public CustomerQuery()
		{
		}

		public string GetCustomerList( string aFilter)
		{
			return String.Empty;
		}

		public string GetSingleCustomerData( string aClientID)
		{
			return String.Empty;
		}

		public string[] GetManyCustomerData( string[] aClientID)
		{
			return null;
        }
    }
}
