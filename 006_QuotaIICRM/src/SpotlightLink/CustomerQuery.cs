/*
 * Reads customer records through the Spotlight data and application libraries and offers them
 * through the remotable customer enumerator interface. Login must run first, because it stores the
 * session token that every later query passes to DataHelper or Spotlight.XMLife.Application. The
 * customer list comes from one fixed SQL query. It is shaped either into a DataTable, which is
 * also kept in the shared DataSet property, or into an indented XML string. Single and batch
 * lookups pass each client ID to GetPerson and return its strings unchanged.
 */
using System;
using System.IO;
using System.Xml;
using System.Data;
using System.Collections;

using Spotlight.Data;
using Spotlight.UserProfileManager;
using Spotlight.XMLife;

namespace QuotaII.CRM.SpotlightLink
{
	public class CustomerQuery : MarshalByRefObject, Interfaces.IQuotaIICRMEnumerator
	{
		public CustomerQuery()
		{
		}

		#region Attributes
		/// <summary>
		/// Session token set by Login; it is null until Login runs, and each query method passes it
		/// on as it stands.
		/// </summary>
		private string token;

		/// <summary>
		/// Holds only the latest customer list table, since each call to GetCustomerListAsDataSet
		/// replaces it.
		/// </summary>
		private DataSet m_DataSet = new DataSet();
		public DataSet DataSet 
		{
			get { return m_DataSet; }
		}

		// Select the customer ID, name and company flag for the customer list
		private string sqlSelectAll = @"SELECT CLID, DisplayName, fCompany FROM T_Client WHERE (RecordType_ID=1) AND (fDelete=0) AND (fCompany=0)ORDER BY DisplayName";
		/// <summary>
		/// Returns a row only when a stored procedure named cs4_GetClientDetails exists.
		/// </summary>
		private string sqlDetectSProc = @"SELECT ROUTINE_NAME FROM INFORMATION_SCHEMA.ROUTINES WHERE (ROUTINE_TYPE = 'PROCEDURE')   AND (SPECIFIC_NAME = 'cs4_GetClientDetails')";
		#endregion

		#region Method Wrappers
		public bool Login( string aUsername, string aPassword, string aDataSource, string aCatalog)
		{
			SecurityServices security = new SecurityServices();
            token = "";
			token = security.InitialiseToken( aUsername, aPassword, aDataSource, aCatalog, false);

			// Success is judged only by length: a token of 20 characters or fewer, such as an
			// empty one, reports failure, yet the field still keeps it.
			return (token.Length > 20);
		}

		public bool IsDatabaseUpgraded()
		{
			// Any exception is reported as false, the same as a missing procedure, so a failed
			// connection looks like an older database.
			try
			{
				DataHelper dh=new DataHelper( token, true);
				if(dh.GetDataSet( CommandType.Text, sqlDetectSProc ) )
				{
					return (dh.DataSet.Tables[0].Rows.Count > 0);
				}
				return false;
			}
			catch(Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Column names match the element names written by GetCustomerList, so both outputs
		/// describe a customer the same way.
		/// </summary>
		public DataTable GetCustomerListAsDataSet( string aFilter)
		{
			DataHelper dh=new DataHelper( token, true);

			// create the result data set
			DataTable aTable = new DataTable("QuotaIICRMCustomerList");
			DataColumn aColumn;
		
			// Create the columns
			aColumn = new DataColumn();
			aColumn.ColumnName = "uniqueID";
			aColumn.Caption    = "Unique ID";
			aColumn.DataType   = System.Type.GetType("System.String");
			aColumn.AutoIncrement = false;
			aColumn.ReadOnly      = false;
			// A duplicate CLID in the query result would make Rows.Add throw, because this column
			// is unique.
			aColumn.Unique        = true;
			aColumn.MaxLength     = 50;
			aTable.Columns.Add( aColumn);

			aColumn = new DataColumn();
			aColumn.ColumnName = "name";
			aColumn.Caption    = "Customer Name";
			aColumn.DataType   = System.Type.GetType("System.String");
			aColumn.AutoIncrement = false;
			aColumn.ReadOnly      = false;
			aColumn.Unique        = false;
			aColumn.MaxLength     = 200;
			aTable.Columns.Add( aColumn);

            aColumn = new DataColumn();
            aColumn.ColumnName = "customertype";
            aColumn.Caption = "Customer Type";
            aColumn.DataType = System.Type.GetType("System.Int32");
            aColumn.AutoIncrement = false;
            aColumn.ReadOnly = false;
            aColumn.Unique = false;
            aTable.Columns.Add(aColumn);


			// Get the list of customers from the database
			if(dh.GetDataSet( CommandType.Text, sqlSelectAll ) )
			{
				// populate the data set
				foreach(DataRow dr in dh.DataSet.Tables[0].Rows)
				{
					DataRow row = aTable.NewRow();
					row["uniqueID"] = dr["CLID"];
					row["name"] = dr["DisplayName"];
					row["customertype"] = dr["fCompany"];
					aTable.Rows.Add( row);
				}
			}

			// add the document to the result DataSet, replacing any earlier list
			if(m_DataSet.Tables.Contains( aTable.TableName))
				m_DataSet.Tables.Remove( aTable.TableName);
			m_DataSet.Tables.Add( aTable);

			return aTable;
		}
		/// <summary>
		/// Writes a QuotaIICRMCustomerList root with one customer element per row. If the query
		/// fails, nothing is written and an empty string is returned.
		/// </summary>
		public string GetCustomerList( string aFilter)
		{
			DataHelper dh=new DataHelper( token, true);
			StringWriter writer=new StringWriter();
			XmlTextWriter xmlWriter=new XmlTextWriter( writer);
			xmlWriter.Formatting=Formatting.Indented;
			if(dh.GetDataSet( CommandType.Text, sqlSelectAll ) )
			{
				xmlWriter.WriteStartElement( "QuotaIICRMCustomerList");
				foreach(DataRow aRow in dh.DataSet.Tables[0].Rows)
				{
					xmlWriter.WriteStartElement( "customer");
					xmlWriter.WriteElementString( "uniqueID", aRow["CLID"].ToString() );
					xmlWriter.WriteElementString( "name", aRow["DisplayName"].ToString() );
					// Only a value whose text is "true" in any case gives 1; any other value,
					// DBNull included, gives 0.
					if (aRow["fCompany"].ToString().ToLower() == "true")
                    {
                        xmlWriter.WriteElementString("customertype", "1");
                    }
                    else
                    {
                        xmlWriter.WriteElementString("customertype", "0");
                    }

					xmlWriter.WriteEndElement();
				}
				xmlWriter.WriteEndElement();
			}
			// The XML is flushed and closed before the StringWriter is read, so the returned
			// string holds all of it.
			xmlWriter.Flush();
			xmlWriter.Close();
			return writer.ToString();
		}

		public string GetSingleCustomerData( string aClientID)
		{
			// This version uses the api to access the data
			Spotlight.XMLife.Application app=new Spotlight.XMLife.Application( token, false);
			return app.GetPerson( aClientID);
		}

		public string[] GetManyCustomerData( string[] aClientID)
		{
			// Results keep the order of the input IDs, one entry per ID, duplicates included; an
			// empty array gives an empty result.
			ArrayList al=new ArrayList();
			Spotlight.XMLife.Application app=new Spotlight.XMLife.Application( token, false);
			foreach(string s in aClientID)
			{
				al.Add( app.GetPerson( s) );
			}

			// return back as a string array
			return (string[])al.ToArray( System.Type.GetType("System.String"));
		}
		#endregion
	}
}
