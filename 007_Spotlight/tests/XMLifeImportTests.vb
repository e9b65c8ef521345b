Imports System.Xml
Imports Spotlight.XMLife

''' <summary>Persons and institutions created and updated from XMLife XML, read back with GetPerson/GetInstitution.</summary>
Public Class XMLifeImportTests

    ''' <summary>A new person (party id not a CLID) with a bank account, an address, a mobile and an e-mail address.</summary>
    Friend Shared Function PersonXml(ByVal Surname As String, Optional ByVal GenderTC As String = "2") As String
        Return "<OLifE><Holding id='Holding_1'><HoldingTypeCode tc='7'/><Banking AppliesToPartyID='Party_1'><AccountNumber>7001</AccountNumber>" &
            "<BankAcctType tc='1'>Checking</BankAcctType><BankName>Second Bank</BankName></Banking></Holding>" &
            "<Party id='Party_1'><FullName>Ann " & Surname & "</FullName><IDReferenceNo>8005040001088</IDReferenceNo><Person><FirstName>Ann</FirstName>" &
            "<LastName>" & Surname & "</LastName><Prefix>Ms</Prefix><MarStat tc='2'/><Gender tc='" & GenderTC & "'/><BirthDate>1980-05-04</BirthDate>" &
            "<EstRetireDate>2040-05-04</EstRetireDate></Person><Address><AddressTypeCode tc='1'/><Line1>1 Main Road</Line1><City>Rondebosch</City>" &
            "<AddressCountryTC tc='27'/></Address><Phone><PhoneTypeCode tc='12'/><DialNumber>0825551234</DialNumber></Phone>" &
            "<EMailAddress><EMailType tc='1'/><AddrLine>ann@example.com</AddrLine></EMailAddress><Client><PrefLanguage tc='1'/></Client></Party></OLifE>"
    End Function

    ''' <summary>
    ''' Parses the strings returned by GetPerson and GetInstitution so the tests can read them as
    ''' XML. LoadXml throws on malformed text, so a bad export fails the test at this point.
    ''' </summary>
    Private Shared Function Load(ByVal Xml As String) As XmlDocument
        Dim objDocument As New XmlDocument()
        objDocument.LoadXml(Xml)
        Return objDocument
    End Function

    ''' <summary>
    ''' The person goes through create, read back, edit the exported document, update and read
    ''' again, and then an institution goes through the same steps. Each call builds a new
    ''' Application from the same login token.
    ''' </summary>
    <Fact> Public Sub CreateAndUpdatePersonAndInstitutionFromXMLife()
        Dim strToken As String = Login()
        Dim strSurname As String = "Xml" & MappingTests.Unique()
        ' The returned CLID is the key for every later GetPerson call. With False as the second
        ' argument an identical person would be refused, so the unique surname keeps runs from
        ' colliding.
        Dim strCLID As String = New Application(strToken, False).CreatePerson(PersonXml(strSurname), False)
        Dim objPerson As XmlDocument = Load(New Application(strToken, False).GetPerson(strCLID))
        Dim objParty As XmlNode = objPerson.SelectSingleNode("OLifE/Party")
        ' Assert.Equal compares the two arrays element by element, so the order of the expected
        ' values must match the order of the reads. Every expected value is one that PersonXml
        ' sent.
        Assert.Equal({"Ann " & strSurname, "8005040001088", "Ms", "2", "2", "1980-05-04", "2040-05-04"}, {objParty("FullName").InnerText, objParty("IDReferenceNo").InnerText,
            objParty("Person")("Prefix").InnerText, objParty("Person")("MarStat").GetAttribute("tc"), objParty("Person")("Gender").GetAttribute("tc"),
            objParty("Person")("BirthDate").InnerText, objParty("Person")("EstRetireDate").InnerText})
        Assert.Equal({"1 Main Road", "0825551234", "ann@example.com", "1"}, {objParty("Address")("Line1").InnerText, objParty("Phone")("DialNumber").InnerText,
            objParty("EMailAddress")("AddrLine").InnerText, objParty("Client")("PrefLanguage").GetAttribute("tc")})
        ' The bank account comes back under a Holding, separate from the Party it applies to.
        Dim objBanking As XmlElement = objPerson.SelectSingleNode("OLifE/Holding/Banking")
        Assert.Equal({"7001", "1", "Second Bank"}, {objBanking("AccountNumber").InnerText, objBanking("BankAcctType").GetAttribute("tc"), objBanking("BankName").InnerText})

        ' The exported document, edited, updates the person: a changed name and marital status, a new address
        ' and no birth date, which leaves the stored one as it is.
        objParty("Person")("FirstName").InnerText = "Anne"
        objParty("Person")("MarStat").SetAttribute("tc", "1")
        Dim objPostal As XmlElement = objPerson.CreateElement("Address")
        objPostal.InnerXml = "<AddressTypeCode tc='2'/><Line1>PO Box 9</Line1>"
        objParty.InsertAfter(objPostal, objParty("Address"))
        objParty("Person").RemoveChild(objParty("Person")("BirthDate"))
        ' The whole exported document is sent back, so its Party id is whatever GetPerson wrote. A
        ' True result means the person was found and updated.
        Assert.True(New Application(strToken, False).UpdatePerson(objPerson.OuterXml))
        objPerson = Load(New Application(strToken, False).GetPerson(strCLID))
        objParty = objPerson.SelectSingleNode("OLifE/Party")
        ' The Banking element is sent again unchanged, so a single Holding shows that the update
        ' did not add a second account.
        Assert.Single(objPerson.SelectNodes("OLifE/Holding"))
        ' The FullName element that was sent still reads "Ann …", yet "Anne …" is expected, so the
        ' stored full name follows the edited FirstName.
        Assert.Equal({"Anne " & strSurname, "1", "1980-05-04"}, {objParty("FullName").InnerText, objParty("Person")("MarStat").GetAttribute("tc"), objParty("Person")("BirthDate").InnerText})
        ' XmlNodeList is not generic, so Cast is needed before Select. The lines come back in
        ' document order.
        Assert.Equal({"1 Main Road", "PO Box 9"}, objParty.SelectNodes("Address/Line1").Cast(Of XmlNode).Select(Function(n) n.InnerText))

        ' An institution has an Organization instead of a Person. The returned id is the key for
        ' GetInstitution.
        Dim strCompany As String = New Application(strToken, False).CreateInstitution("<OLifE><Party id='Party_2'><FullName>Acme " & strSurname & "</FullName>" &
            "<Organization><OrgForm tc='2'/><AbbrName>ACM</AbbrName></Organization><Address><AddressTypeCode tc='2'/><Line1>PO Box 1</Line1></Address></Party></OLifE>", False)
        objParty = Load(New Application(strToken, False).GetInstitution(strCompany)).SelectSingleNode("OLifE/Party")
        Assert.Equal({"Acme " & strSurname, "2", "ACM", "PO Box 1"}, {objParty("FullName").InnerText, objParty("Organization")("OrgForm").GetAttribute("tc"),
            objParty("Organization")("AbbrName").InnerText, objParty("Address")("Line1").InnerText})
        Assert.True(New Application(strToken, False).UpdateInstitution("<OLifE><Party id='Party_" & strCompany & "'><FullName>Acme Holdings " & strSurname & "</FullName>" &
            "<Organization><OrgForm tc='2'/></Organization></Party></OLifE>"))
        objParty = Load(New Application(strToken, False).GetInstitution(strCompany)).SelectSingleNode("OLifE/Party")
        Assert.Equal({"Acme Holdings " & strSurname, "ACM"}, {objParty("FullName").InnerText, objParty("Organization")("AbbrName").InnerText})
    End Sub

End Class

''' <summary>
''' These tests cover the cases where an import is refused: duplicate persons, codes with no
''' mapping, and parties of the wrong kind or with an unknown id.
''' </summary>
Public Class XMLifeImportRules

    ''' <summary>A person with the same first name, surname and birth date is a duplicate unless duplicates are allowed.</summary>
    <Fact> Public Sub DuplicatePersonsAreRefusedUnlessAllowed()
        Dim strToken As String = Login()
        Dim strXml As String = XMLifeImportTests.PersonXml("Dup" & MappingTests.Unique())
        Dim strFirst As String = New Application(strToken, False).CreatePerson(strXml, False)
        ' The identical document is sent again with duplicates still not allowed, so this call
        ' must throw.
        Dim objDuplicate = Assert.Throws(Of SpotlightXMLifeDuplicatesException)(Function() New Application(strToken, False).CreatePerson(strXml, False))
        ' The exception lists the ids of the matching persons, and that list includes the person
        ' created first.
        Assert.Contains(strFirst, objDuplicate.Duplicates)
        ' With True, the same document creates a second person with a new id.
        Assert.NotEqual(strFirst, New Application(strToken, False).CreatePerson(strXml, True))
    End Sub

    ''' <summary>An OLife code with no mapping is refused by type and rolls the whole party back.</summary>
    <Fact> Public Sub AnUnmappedCodeRollsThePartyBack()
        Dim strToken As String = Login()
        Dim strSurname As String = "Wrong" & MappingTests.Unique()
        ' Duplicates are allowed here, so only the gender code 9 can cause the refusal.
        Dim objWrong = Assert.Throws(Of SpotlightXMLifeWrongCodeException)(Function() New Application(strToken, False).CreatePerson(XMLifeImportTests.PersonXml(strSurname, "9"), True))
        ' LookupTable and LookupTableID name the table and the code that had no mapping.
        Assert.Equal({"Gender Type", "9"}, {objWrong.LookupTable, objWrong.LookupTableID})
        ' No client can be found by the surname, so nothing from the party stayed after the
        ' failure.
        Assert.Null(New ClientServices.Client.Client(strToken, False).GetClients(DisplayName:=strSurname))
    End Sub

    ''' <summary>The document must hold the party kind asked for, and an update must name a client of the login's group.</summary>
    <Fact> Public Sub WrongKindsAndUnknownClientsAreRefused()
        Dim strToken As String = Login()
        ' A document holding a Person is not accepted as an institution. Only the fact of an
        ' exception is checked, not its type.
        Assert.ThrowsAny(Of Exception)(Function() New Application(strToken, False).CreateInstitution(XMLifeImportTests.PersonXml("Kind"), True))
        Assert.ThrowsAny(Of Exception)(Function() New Application(strToken, False).UpdatePerson("<OLifE><Party id='Party_1'><Organization/></Party></OLifE>"))
        ' An id that matches no client makes UpdatePerson return False rather than throw.
        Assert.False(New Application(strToken, False).UpdatePerson("<OLifE><Party id='Party_" & Guid.NewGuid.ToString & "'><Person/></Party></OLifE>"))
        ' A document with no Party also returns False.
        Assert.False(New Application(strToken, False).UpdatePerson("<OLifE/>"))
    End Sub

End Class
