Imports System.Xml
Imports Spotlight.ClientServices
Imports LookUpType = Spotlight.ClientServices.Enums.LookUpType
Imports Spotlight.ClientServices.Client

''' <summary>Lookups, user and group details, and the XMLife export.</summary>
Public Class ServicesTests

    <Fact> Public Sub Lookups()
        Dim objLookUp As New Utilities.LookUp(Login(), False)
        ' The seed has four titles, and the table is named after the lookup type.
        Assert.Equal(4, objLookUp.GetLookup(LookUpType.Title).Tables("Title").Rows.Count)
        Assert.Equal("Ms", objLookUp.GetLookup(LookUpType.Title, "3").Tables(0).Rows(0)("F0"))
        ' Country IDs are passed as braced GUID strings.
        Assert.Equal("27", objLookUp.GetLookup(LookUpType.Country, "{bf000000-0000-4000-8000-000000000001}").Tables(0).Rows(0)("TelephoneCode"))
        Assert.Equal("Trust", objLookUp.GetLookup(LookUpType.Co, "3").Tables(0).Rows(0)("F0"))
        ' An unknown ID gives Nothing rather than an empty set.
        Assert.Null(objLookUp.GetLookup(LookUpType.Title, "99"))
    End Sub

    <Fact> Public Sub UserAndGroupDetails()
        Dim strToken As String = Login()
        Dim objServices As New Services.Services(strToken, False)
        ' With no argument the details are the logged-in user's; passing the group CLID returns
        ' the group's row.
        Dim objUser As DataRow = objServices.GetUserDetail().Tables("UserDetail").Rows(0)
        Assert.Equal({UserCLID, "spot", "Sam Spot", GroupCLID}, {objUser("UserGroup_CLID"), objUser("LoginName"), objUser("ReportName"), objUser("Parent_CLID")})
        Assert.Equal("Head Office", objServices.GetUserDetail(GroupCLID).Tables(0).Rows(0)("DisplayName"))
        Assert.Equal(UserCLID, objServices.GetUsersGroups().Tables("UsersGroups").Rows(0)("UserGroup_CLID"))
        ' With the user CLID and False, the result lists the group the user belongs to.
        Assert.Equal(GroupCLID, objServices.GetUsersGroups(UserCLID, False).Tables(0).Rows(0)("UserGroup_CLID"))
        Dim objTransaction As New DataTransaction(strToken, False)
        ' Services built on a DataTransaction runs its query in that transaction, which is then
        ' committed.
        Assert.Equal("spot", New Services.Services(objTransaction).GetUserDetailFromMainFrameLogin("SPOT01").Tables(0).Rows(0)("LoginName"))
        objTransaction.Commit()
    End Sub

    <Fact> Public Sub ExportPersonAndInstitutionAsXMLife()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        ' NewIndividual returns the new CLID and fills strSurname through its ByRef argument.
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", strSurname)
        Assert.True(New Individual(strToken, False).UpdateIndividualMaritalStatus(strCLID, True, 2, #2/2/2002#, False))
        Call New Address(strToken, False, strCLID).CreateAddress2(strCLID, 1, "1 Main Road", Suburb:="Rondebosch", CountryID:="bf000000-0000-4000-8000-000000000001")
        Call New Phone(strToken, False, strCLID).CreatePhone2(strCLID, 1, "", "ann@example.com", "")
        Call New Bank(strToken, False, strCLID).CreateBank2(strCLID, 1, "Main", "250655", "62000001", "Cheque", "")
        Dim objPerson As New XmlDocument()
        ' GetPerson returns the document as an XML string. The party id is "Party_" & CLID.
        objPerson.LoadXml(New XMLife.Application(strToken, False).GetPerson(strCLID))
        Dim objParty As XmlNode = objPerson.SelectSingleNode("OLifE/Party")
        Assert.Equal("Party_" & strCLID, objParty.Attributes("id").Value)
        ' Stored IDs are exported through codes, so marital status 2 is expected as MarStat tc
        ' "1".
        Assert.Equal({"Ann " & strSurname, "Ann", "1980-05-04", "2", "1"}, {objParty("FullName").InnerText, objParty("Person")("FirstName").InnerText,
            objParty("Person")("BirthDate").InnerText, objParty("Person")("Gender").GetAttribute("tc"), objParty("Person")("MarStat").GetAttribute("tc")})
        ' The address country is exported as "27", the same value the Lookups test reads as that
        ' country's TelephoneCode.
        Assert.Equal({"1 Main Road", "27"}, {objParty("Address")("Line1").InnerText, objParty("Address")("AddressCountryTC").GetAttribute("tc")})
        Assert.Equal("ann@example.com", objParty.SelectSingleNode("EMailAddress/AddrLine").InnerText)
        ' The bank account sits under Holding/Banking, not under Party.
        Assert.Equal("62000001", objPerson.SelectSingleNode("OLifE/Holding/Banking/AccountNumber").InnerText)

        Dim objCompany As New Company(strToken, False)
        Dim strCompany As String = objCompany.CreateCompany2("Acme " & strSurname, 1, "", CompanyType_ID:=1, TradeName:="Acme Trading", RegistrationNo:="2001/1")
        Dim objInstitution As New XmlDocument()
        objInstitution.LoadXml(New XMLife.Application(strToken, False).GetInstitution(strCompany))
        objParty = objInstitution.SelectSingleNode("OLifE/Party")
        ' The institution's FullName is its trade name, not the name passed first to
        ' CreateCompany2.
        Assert.Equal({"Acme Trading", "2001/1", "2"}, {objParty("FullName").InnerText, objParty("IDReferenceNo").InnerText, objParty("Organization")("OrgForm").GetAttribute("tc")})
        ' Asking for a person with a company's ID throws.
        Assert.ThrowsAny(Of Exception)(Function() New XMLife.Application(strToken, False).GetPerson(strCompany))
    End Sub

End Class
