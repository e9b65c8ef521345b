Imports System.IO
Imports Spotlight.ClientServices
Imports Spotlight.ClientServices.Client
Imports Spotlight.ClientServices.Documents

''' <summary>The rules that the documents folder, the archive copy and the activities rest on.</summary>
Public Class DocumentActivityRuleTests

    ''' <summary>One folder a client, never outside the base, never over another client's.</summary>
    <Fact> Public Sub DocumentsFolderRefusals()
        ' A fresh base folder, so the folders below are made and checked under it.
        Dim strBase As String = DocumentTests.NewDocumentsFolderPath()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        ' NewIndividual fills strSurname, which the expected folder names below include.
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", strSurname)
        Dim objFolder As New DocumentsFolder(strToken, False, strCLID)
        Assert.True(objFolder.CreateDocumentsFolder("", strCLID))
        ' A second create for the same client fails with a message containing "already exists".
        Assert.Contains("already exists", Assert.ThrowsAny(Of Exception)(Function() objFolder.CreateDocumentsFolder("", strCLID)).Message)
        ' A name climbing out of the base is refused, and the next check shows nothing was made
        ' beside the base.
        Assert.Contains("not valid", Assert.ThrowsAny(Of Exception)(Function() objFolder.CreateCustomFolder("", strCLID, "..\Outside")).Message)
        Assert.False(Directory.Exists(Path.Combine(Path.GetDirectoryName(strBase), "Outside")))
        ' A client of the same name and birth date finds the folder taken; the folder stays.
        Dim strTwin As String = ""
        ' CreateIndividual fills strTwin with the new CLID. #5/4/1980# is 4 May 1980, which folder
        ' names show as (04-05-1980).
        Assert.True(New Individual(strToken, False).CreateIndividual(strTwin, strSurname, 1, "", First1:="Ann", DateOfBirth:=#5/4/1980#))
        Dim objTaken = Assert.Throws(Of SpotlightClientSerivcesFolderExistsForDifferentClient)(Function() New DocumentsFolder(strToken, False, strTwin).CreateDocumentsFolder("", strTwin))
        ' The exception carries the first client's CLID as written in the folder's Spotlight.ini,
        ' in braces.
        Assert.Equal("{" & strCLID & "}", objTaken.CLIDInINIFile)
        Assert.True(File.Exists(Path.Combine(strBase, "Ann " & strSurname & " (04-05-1980)", "Spotlight.ini")))
    End Sub

    ''' <summary>The outdated check's codes, a folder missing on disk made again by the rename, and a
    ''' folder on disk already marked for the client taken over by the create.</summary>
    <Fact> Public Sub DocumentsFolderMissingOrFoundOnDisk()
        Dim strBase As String = DocumentTests.NewDocumentsFolderPath()
        Dim strToken As String = Login()
        Dim strSurname As String = Nothing
        Dim strCLID As String = ClientTests.NewIndividual(strToken, "Ann", strSurname)
        Dim objFolder As New DocumentsFolder(strToken, False, strCLID)
        ' With no folder yet for the client the check gives 2.
        Assert.Equal(2, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        Dim strFound As String = Path.Combine(strBase, "Ann " & strSurname & " (04-05-1980)")
        Directory.CreateDirectory(strFound)
        ' Writes the same Spotlight.ini layout the create writes: a [CLID] line, then the CLID in
        ' braces.
        File.WriteAllText(Path.Combine(strFound, "Spotlight.ini"), "[CLID]" & vbCrLf & "{" & strCLID & "}" & vbCrLf)
        File.WriteAllText(Path.Combine(strFound, "letter.txt"), "kept")
        ' The create takes over the folder already on disk for this CLID and leaves its letter.txt
        ' in place.
        Assert.True(objFolder.CreateDocumentsFolder("", strCLID))
        Assert.True(File.Exists(Path.Combine(strFound, "letter.txt")))
        Directory.Delete(strFound, True)
        ' With the folder record present but its directory deleted the check gives 4; renaming the
        ' client then gives 3, and UpdateFolderName makes the folder under the new name, after
        ' which the check gives 0.
        Assert.Equal(4, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        Dim objPerson As New Individual(strToken, False)
        Assert.True(objPerson.Refresh(GroupCLID, strCLID))
        objPerson.First1 = "Anna"
        Assert.True(objPerson.Update())
        Assert.Equal(3, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
        Assert.True(objFolder.UpdateFolderName(GroupCLID, strCLID))
        Assert.True(File.Exists(Path.Combine(strBase, "Anna " & strSurname & " (04-05-1980)", "Spotlight.ini")))
        Assert.Equal(0, objFolder.CheckIfFolderNameOutdated(strCLID, GroupCLID))
    End Sub

    <Fact> Public Sub DuplicateOfAMissingClientIsNone()
        Dim strToken As String = Login()
        ' A fresh GUID matches no client, so the duplicate returns "" and no archive row appears;
        ' GetDataSet gives False for an empty result.
        Dim strMissing As String = Guid.NewGuid.ToString
        Assert.Equal("", New DuplicateClient(strToken, False).DoDuplicateFNA(strMissing, 11))
        Dim objHelper As New DataHelper(strToken, False)
        Assert.False(objHelper.GetDataSet(CommandType.Text, "SELECT * FROM T_ClientArchive WHERE CLID = @CLID", {SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 36, strMissing)}))
    End Sub

    ''' <summary>A zero rate is the user's own rate from T_UsersGroups; another rate is kept.</summary>
    <Fact> Public Sub ActivityRatesDefaultToTheUsers()
        Dim strToken As String = Login()
        Dim strUser As String = Guid.NewGuid.ToString
        Dim objHelper As New DataHelper(strToken, False)
        ' Rates 60 and 3.5 are stored on a new user row so that these defaults can be told apart
        ' from the given 45 and 2.
        objHelper.ExecuteQuery(CommandType.Text, "INSERT INTO T_UsersGroups (UserGroup_CLID, IsUser, DisplayName, userrate, MileageRate) VALUES (@User, 1, 'Rate user', 60, 3.5)",
            {SQLFunctions.InitializeParameter("@User", SqlDbType.VarChar, 36, strUser)})
        Dim objActivities As New Activities.Activities(strToken, False)
        Assert.True(objActivities.Refresh(objActivities.CreateActivity2(strUser, Description:="Own rates")))
        Assert.Equal({60D, 3.5D}, {objActivities.UserRate, objActivities.MileageRate})
        Assert.True(objActivities.Refresh(objActivities.CreateActivity2(strUser, Description:="Given rates", UserRate:=45, MileageRate:=2)))
        Assert.Equal({45D, 2D}, {objActivities.UserRate, objActivities.MileageRate})
    End Sub

End Class
