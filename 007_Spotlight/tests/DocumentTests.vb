Imports System.IO
Imports Microsoft.Win32
Imports Spotlight.ClientServices.Client
Imports Spotlight.ClientServices.Documents

''' <summary>A client's documents, notes and documents folder, and its archive copy.</summary>
Public Class DocumentTests

    ''' <summary>Points the documents folder path that DocumentsFolder reads at a new temporary folder.</summary>
    Friend Shared Function NewDocumentsFolderPath() As String
        ' A GUID-named folder under the temp path keeps this base apart from those of other tests
        ' and runs.
        Dim strBase As String = Path.Combine(Path.GetTempPath(), "spotlight-docs-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strBase)
        ' HKCU\Software\VB and VBA Program Settings is where Visual Basic's SaveSetting and
        ' GetSetting keep values, here application Spotlight, section Options. The value is shared
        ' by the whole process and each call overwrites it; the assembly-wide CollectionBehavior
        ' attribute in JobTests.vb turns off parallel runs, so a test's base stays set while it
        ' runs.
        Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\Spotlight\Options")
            objKey.SetValue("DocumentsFolderPath", strBase)
        End Using
        Return strBase
    End Function

    <Fact> Public Sub PersonalDocumentStore()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objStore As New DocumentPersonal(strToken, False)
        ' The values come back through matching properties below: path, description, private flag
        ' as a string, password, created and accessed times given as text, content, application,
        ' user and report ID 3.
        Dim strID As String = objStore.CreateDocumentStore2(strCLID, 1, "/docs/will.pdf", "Will", "True", "secret", "2024-03-01 10:00", "2024-03-02 11:30", "Last will", "acrobat", UserCLID, 3)
        Assert.True(objStore.Refresh(strCLID, "1", strID))
        Assert.Equal({"/docs/will.pdf", "Will", "True", "secret", "Last will", "acrobat", UserCLID}, {objStore.DocumentPath, objStore.Description, objStore.sPrivate, objStore.PrivatePassword, objStore.Content, objStore.ShowWithApplication, objStore.UserID})
        ' The time strings come back as dates: "2024-03-01 10:00" is 1 March 2024 at 10:00 AM.
        Assert.Equal({#3/1/2024 10:00:00 AM#, #3/2/2024 11:30:00 AM#}, {CDate(objStore.DateCreated), CDate(objStore.DateAccessed)})
        Assert.Equal(3L, objStore.ReportID)
        objStore.Description = "Will of 2024" : objStore.sPrivate = "False"
        ' Update writes the changed description and private flag; the reload below shows the path
        ' and the creation date kept.
        Assert.True(objStore.Update())
        Dim objLoaded As New DocumentPersonal(strToken, False)
        Assert.True(objLoaded.Refresh(strCLID, "1", strID))
        Assert.Equal({"Will of 2024", "False", "/docs/will.pdf"}, {objLoaded.Description, objLoaded.sPrivate, objLoaded.DocumentPath})
        Assert.Equal(#3/1/2024 10:00:00 AM#, CDate(objLoaded.DateCreated))
        ' No stores of type 2 exist for this client, so GetDocumentStores returns Nothing.
        Assert.Null(objLoaded.GetDocumentStores(strCLID, 2))
        Assert.True(objLoaded.DeleteDocumentStore(strID))
        Assert.False(objLoaded.Refresh(strCLID, "1", strID))
    End Sub

    <Fact> Public Sub Notes()
        Dim strToken As String = Login()
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", Nothing)
        Dim objNote As New Note(strToken, False, strCLID)
        ' Each CreateNote2 returns the new note's ID; #3/5/2024# is 5 March 2024 at midnight.
        Dim strFirst As String = objNote.CreateNote2(strCLID, 1, "Call", "Phoned about the review", #3/1/2024 9:00:00 AM#, UserCLID)
        Dim strSecond As String = objNote.CreateNote2(strCLID, 2, "Meeting", "Met at the office", #3/5/2024#, UserCLID)
        Assert.True(objNote.Refresh(strCLID, strFirst))
        Assert.Equal({"Call", "Phoned about the review", UserCLID}, {objNote.Title, objNote.Notes, objNote.UserID})
        Assert.Equal(#3/1/2024 9:00:00 AM#, objNote.NoteDate)
        objNote.Title = "Call back"
        Assert.True(objNote.Update())
        ' The client's notes load into a Notes collection and save from there.
        Dim objPerson As New Individual(strToken, False)
        Assert.True(objPerson.Refresh(GroupCLID, strCLID))
        ' The client's Notes collection is reached through its Phones and holds both notes with
        ' their IDs; the first already shows the title changed by Update above.
        Dim objNotes As Notes = objPerson.Phones.Notes
        Dim colLoaded As List(Of Note) = objNotes.Cast(Of Note).ToList()
        Assert.Equal({"Call back", "Meeting"}, colLoaded.Select(Function(n) n.Title))
        Assert.Equal({strFirst, strSecond}, colLoaded.Select(Function(n) n.NoteID))
        ' A change made to a Note in the collection is saved by the collection's Update, not by
        ' the note's own.
        colLoaded(1).Notes = "Met at home"
        Assert.True(objNotes.Update())
        Assert.True(objNote.Refresh(strCLID, strSecond))
        ' The note type comes back as a Long, 2 as created.
        Assert.Equal({"Met at home", 2L}, {objNote.Notes, objNote.NoteTypeID})
        ' CreateBank on Notes adds a new Note to the collection; after the collection's Update its
        ' NoteID is filled in, which the Refresh below uses.
        Dim objNew As Note = objNotes.CreateBank()
        objNew.NoteTypeID = 1 : objNew.Title = "Letter" : objNew.Notes = "Sent the forms" : objNew.NoteDate = #3/9/2024# : objNew.UserID = UserCLID
        Assert.True(objNotes.Update())
        Assert.True(objNote.Refresh(strCLID, objNew.NoteID))
        Assert.Equal({"Letter", "Sent the forms"}, {objNote.Title, objNote.Notes})
        Assert.True(objNote.DeleteNote(strFirst))
        Assert.False(objNote.Refresh(strCLID, strFirst))
    End Sub

    <Fact> Public Sub DocumentsFolderOnDisk()
        Dim strBase As String = NewDocumentsFolderPath()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", strSurname)
        Dim objFolder As New DocumentsFolder(strToken, False, strCLID)
        Dim strID As String = ""
        ' strID is empty going in and receives the new folder's ID, compared below with
        ' DocumentsFolderID.
        Assert.True(objFolder.CreateDocumentsFolder(strID, strCLID))
        Dim strName As String = "Ann " & strSurname & " (04-05-1980)"
        ' Only the first two lines of Spotlight.ini are checked: the [CLID] header and the CLID in
        ' braces.
        Assert.Equal({"[CLID]", "{" & strCLID & "}"}, File.ReadAllLines(Path.Combine(strBase, strName, "Spotlight.ini")).Take(2))
        Assert.True(objFolder.Refresh())
        ' Refresh loads the record: FolderPath is the base and FolderName the client's own folder.
        Assert.Equal({strID, strName, strBase}, {objFolder.DocumentsFolderID, objFolder.FolderName, objFolder.FolderPath})
        Assert.Equal(0, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        ' The client is renamed: the folder is out of date until it is renamed too.
        Dim objPerson As New Individual(strToken, False)
        Assert.True(objPerson.Refresh(GroupCLID, strCLID))
        objPerson.Surname = "Brown"
        Assert.True(objPerson.Update())
        ' Changing the surname makes the check give 1; UpdateFolderName then moves the directory,
        ' so the old name is gone and "Ann Brown (04-05-1980)" exists.
        Assert.Equal(1, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        Assert.True(objFolder.UpdateFolderName(GroupCLID, strCLID))
        Assert.Equal({False, True}, {Directory.Exists(Path.Combine(strBase, strName)), Directory.Exists(Path.Combine(strBase, "Ann Brown (04-05-1980)"))})
        Assert.Equal(0, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        Assert.True(objFolder.Refresh())
        Assert.Equal("Ann Brown (04-05-1980)", objFolder.FolderName)
        ' Another client gets a folder of its own choosing.
        Dim strOther As String = ClientTests.NewIndividual(strToken, "Bob", Nothing)
        Dim objOther As New DocumentsFolder(strToken, False, strOther)
        ' A custom folder name is taken as given, with no birth date added.
        Assert.True(objOther.CreateCustomFolder("", strOther, "Shared " & strSurname))
        Assert.True(objOther.Refresh())
        Assert.Equal("Shared " & strSurname, objOther.FolderName)
        Assert.True(File.Exists(Path.Combine(strBase, "Shared " & strSurname, "Spotlight.ini")))
        ' A client without a date of birth: the name alone, up to date.
        Dim strNoDOB As String = ""
        ' Created with first name Cy and no DateOfBirth; strNoDOB receives the new CLID.
        Assert.True(New Individual(strToken, False).CreateIndividual(strNoDOB, strSurname, 1, "", First1:="Cy"))
        Dim objPlain As New DocumentsFolder(strToken, False, strNoDOB)
        Assert.True(objPlain.CreateDocumentsFolder("", strNoDOB))
        ' Without a birth date the folder name is first name and surname alone, and the check
        ' gives 0 for it.
        Assert.True(Directory.Exists(Path.Combine(strBase, "Cy " & strSurname)))
        Assert.Equal(0, objPlain.CheckIfFolderNameOutdated(strNoDOB, GroupCLID))
    End Sub

    <Fact> Public Sub DuplicateFNAForArchive()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", strSurname)
        Dim strSpouse As String = ClientTests.NewIndividual(strToken, "Sam", Nothing)
        Dim objClient As New Client(strToken, False)
        ' Relates the second client to Ann with type 1, so the duplicate below carries that client
        ' over too.
        Assert.True(objClient.SetRelationship(strSpouse, 1, strCLID))
        Assert.NotEmpty(New Address(strToken, False, strCLID).CreateAddress2(strCLID, 1, "1 Main Road"))
        Dim strHouse As String = Guid.NewGuid.ToString
        Dim objHelper As New DataHelper(strToken, False)
        ' Two assets for Ann: the Flat names the House as its parent, with values 900000 and
        ' 100000.
        objHelper.ExecuteQuery(CommandType.Text, "INSERT INTO T_Asset VALUES (@House, @CLID, NULL, 1, 'House', 900000), (@Flat, @CLID, @House, 1, 'Flat', 100000)",
            {SQLFunctions.InitializeParameter("@House", SqlDbType.VarChar, 36, strHouse), SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 36, strCLID), SQLFunctions.InitializeParameter("@Flat", SqlDbType.VarChar, 36, Guid.NewGuid.ToString)})
        objHelper.ExecuteQuery(CommandType.Text, "INSERT INTO tblProposal VALUES (@ID, @CLID, 'Tax 2024', 2024, 500000, 100000)",
            {SQLFunctions.InitializeParameter("@ID", SqlDbType.VarChar, 36, Guid.NewGuid.ToString), SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 36, strCLID)})
        ' A pending activity for the related client, due 1 June 2024, expected again under the
        ' copy.
        Dim strActivity As String = New ClientServices.Activities.Activities(strToken, False).CreateActivity2(UserCLID, strSpouse, Description:="Review the policy", DueDate:=#6/1/2024#)

        ' Copies Ann with record type 11 and returns the copy's CLID.
        Dim strCopy As String = New DuplicateClient(strToken, False).DoDuplicateFNA(strCLID, 11)
        Assert.NotEqual(strCLID, strCopy)
        Dim objCopy As New Individual(strToken, False)
        Assert.True(objCopy.Refresh(GroupCLID, strCopy))
        Assert.Equal({"Ann " & strSurname, "11"}, {objCopy.DisplayName, CStr(objCopy.RecordTypeID)})
        Assert.Equal("1 Main Road", New Address(strToken, False, strCopy).GetAddresses().Tables(0).Rows(0)("szLine_1"))
        ' Rows runs a query with @CLID bound to the copy's CLID and returns its rows, failing the
        ' test on an empty result.
        Dim Rows = Function(strSQL As String) As DataRow()
                       Assert.True(objHelper.GetDataSet(CommandType.Text, strSQL, {SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 36, strCopy)}))
                       Return objHelper.DataSet.Tables(0).Select()
                   End Function
        ' Ordering by value puts the House (900000) before the Flat (100000), so row 0 is the
        ' copied house.
        Dim objAssets As DataRow() = Rows("SELECT Asset_ID, ParentAsset_ID, Description FROM T_Asset WHERE CLID = @CLID ORDER BY Value DESC")
        Assert.Equal({"House", "Flat"}, objAssets.Select(Function(r) r("Description")))
        ' The copied Flat points at the copied House's new ID, not at strHouse.
        Assert.Equal(objAssets(0)("Asset_ID"), objAssets(1)("ParentAsset_ID"))
        Assert.NotEqual(strHouse, objAssets(0)("Asset_ID"))
        Assert.Equal("Tax 2024", Rows("SELECT Description FROM tblProposal WHERE ClientID = @CLID")(0)(0))
        ' The archive row links the copy to the original CLID with the description "FSE Archive".
        Assert.Equal({strCLID, "FSE Archive"}, Rows("SELECT CLID, ArchiveDesc FROM T_ClientArchive WHERE ArchiveCLID = @CLID").Single().ItemArray)
        ' The spouse is copied too, with its activities, and related to the copy.
        Dim objRelation As DataRow = objClient.GetRelationships(strCopy).Tables(0).Rows.Cast(Of DataRow).Single()
        ' The copy's single relation is a new record, whose display name still starts with "Sam ".
        Assert.NotEqual(strSpouse, objRelation("Related_CLID"))
        Assert.StartsWith("Sam ", CStr(objRelation("DisplayName")))
        Dim objActivity As DataRow = New ClientServices.Activities.Activities(strToken, False).GetContactsPendingActivities(UserCLID, objRelation("Related_CLID")).Tables(0).Rows(0)
        Assert.Equal("Review the policy", objActivity("Description"))
        ' The activity is copied under a new ID and found among the pending activities of the new
        ' related client.
        Assert.NotEqual(strActivity, objActivity("Activity_ID"))
    End Sub

End Class
