Imports Spotlight.ClientServices.Client

''' <summary>Addresses, phones and the call log, bank accounts of a new individual.</summary>
Public Class DetailTests

    ''' <summary>
    ''' Country ID written to the address and to the phone, and compared on read-back.
    ''' </summary>
    Private Const SouthAfrica As String = "bf000000-0000-4000-8000-000000000001"

    <Fact> Public Sub Addresses()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objPerson As New Individual(strToken, False)
        Assert.True(objPerson.Refresh(GroupCLID, strCLID))
        ' The address is made in the individual's Addresses collection and saved by the
        ' individual's Update, then loaded through a separate Address to show it reached the
        ' database.
        Dim objAddress As Address = objPerson.Addresses.CreateAddress()
        objAddress.AddressTypeID = 1 : objAddress.Line1 = "1 Main Road" : objAddress.Suburb = "Rondebosch" : objAddress.CountryID = SouthAfrica : objAddress.OccupationDate = #3/1/2020#
        Assert.True(objPerson.Update())
        Dim objLoaded As New Address(strToken, False, strCLID)
        Assert.True(objLoaded.Refresh(objAddress.AddressID))
        Assert.Equal({"1 Main Road", "Rondebosch", SouthAfrica}, {objLoaded.Line1, objLoaded.Suburb, objLoaded.CountryID})
        objLoaded.Line1 = "2 Main Road"
        Assert.True(objLoaded.Update())
        ' CreateAddress2 inserts at once and returns the new address ID.
        Dim strPostal As String = objLoaded.CreateAddress2(strCLID, 2, "PO Box 1")
        ' GetAddresses returns a DataSet whose "Address" table lists both first lines, in this
        ' order.
        Assert.Equal({"2 Main Road", "PO Box 1"}, objLoaded.GetAddresses().Tables("Address").Rows.Cast(Of DataRow).Select(Function(r) r("szLine_1")))
        Assert.True(objLoaded.Refresh(strPostal))
        ' The postal address was created without an occupation date, so it reads back as the
        ' default Date.
        Assert.Equal(New Date(), objLoaded.OccupationDate)
        Assert.True(objLoaded.DeleteAddress(strPostal))
        Assert.Equal(1, objLoaded.GetAddresses().Tables(0).Rows.Count)
    End Sub

    <Fact> Public Sub PhonesEMailAndCallLog()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objPhone As New Phone(strToken, False, strCLID)
        ' Type 4 takes a code and a number; type 1 gets an e-mail address in the number argument
        ' with an empty code.
        Dim strMobile As String = objPhone.CreatePhone2(strCLID, 4, "082", "5551234", "")
        Dim strMail As String = objPhone.CreatePhone2(strCLID, 1, "", "ann@example.com", "")
        Assert.Equal(2, objPhone.GetPhones().Tables("Phone").Rows.Count)
        ' UpdatePhone rewrites the code from 082 to 083 and sets the country.
        Assert.True(objPhone.UpdatePhone(strMobile, strCLID, 4, "083", "5551234", "", SouthAfrica))
        Assert.True(objPhone.Refresh(strMobile))
        Assert.Equal({"083", SouthAfrica}, {objPhone.PhoneCode, objPhone.CountryID})
        Assert.True(objPhone.DeletePhone(strMail))
        Assert.Equal(1, objPhone.GetPhones().Tables(0).Rows.Count)
        ' Returns the new log ID, which GetPhoneLog loads into a "PhoneLog" table.
        Dim strLog As String = objPhone.CreatePhoneLog(strCLID, "", 1, UserCLID, #3/1/2024 9:30:00 AM#, "0835551234", Nothing, "Review", "Called about the review")
        Dim objLog As DataRow = objPhone.GetPhoneLog(strLog).Tables("PhoneLog").Rows(0)
        Assert.Equal({strCLID, "Review", "Called about the review"}, {objLog("CLID"), objLog("Subject"), objLog("Note")})
    End Sub

    <Fact> Public Sub BankAccounts()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objBank As New Bank(strToken, False, strCLID)
        ' Balance is passed by name as 1500.25 and reads back exactly as a Decimal.
        Dim strBank As String = objBank.CreateBank2(strCLID, 1, "Main", "250655", "62000001", "Cheque", "Salary", Balance:=1500.25D)
        Assert.True(objBank.Refresh(strBank))
        Assert.Equal({"62000001", "Cheque"}, {objBank.Number, objBank.BankType})
        Assert.Equal(1500.25D, CDec(objBank.Balance))
        ' UpdateBank is called without a balance; the reload shows it as 0, while the type moves
        ' from 1 to 2.
        Assert.True(objBank.UpdateBank(strCLID, strBank, 2, "Main", "250655", "62000001", "Savings", "Salary"))
        Assert.True(objBank.Refresh(strBank))
        Assert.Equal({2L, 0L}, {CLng(objBank.TLBankID), CLng(objBank.Balance)})
        Assert.True(objBank.DeleteBank(strBank))
        ' After the delete GetBanks returns Nothing rather than an empty DataSet.
        Assert.Null(objBank.GetBanks(strBank))
    End Sub

End Class
