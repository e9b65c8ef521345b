' Keeps a client's documents folder in step between a directory under a base path read from the
' current user's registry and a database record reached through stored procedures. Creation works
' out the folder name from the client's display name, adding the date of birth for record type 1,
' and checks that the path stays inside the base folder. It then writes a Spotlight.ini holding
' the CLID in braces and inserts the record. Renaming compares the stored name with a freshly
' computed one, moves the directory and updates the record. FolderName is set by the name lookup
' or by Refresh and read by later steps, while the created and renamed flags let DeleteFolder and
' RollBackFolderRename undo only what this instance did.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.IO
Imports System.text.regularExpressions

Namespace ClientServices.Documents
    ''' <summary>
    ''' Every query below branches on the inherited UseTransactions, calling the transaction
    ''' overload when it is True and the Token overload otherwise.
    ''' </summary>
    <Serializable()> Public Class DocumentsFolder
        Inherits Spotlight.Data.DataServices

        Private m_strDocumentsFolderID As String
        Private m_strCLID As String
        ''' <summary>
        ''' Filled either by GetFoldernameForClient with a computed name or by SetPropertyValues
        ''' with the stored name; later steps read whichever value was set last.
        ''' </summary>
        Private m_strFolderName As String
        ''' <summary>
        ''' Holds the base documents path from the registry, set by SetPropertyValues; it does not
        ''' include the folder name.
        ''' </summary>
        Private m_strFolderPath As String
        ''' <summary>
        ''' True only while a directory made by CreateWindowsFolder has not been removed;
        ''' DeleteFolder does nothing unless this is set.
        ''' </summary>
        Private m_blnFolderCreated As Boolean
        ''' <summary>
        ''' Full path of the directory CreateWindowsFolder last created, the one DeleteFolder
        ''' removes.
        ''' </summary>
        Private m_strDeleteFolder As String
        ''' <summary>
        ''' Set when UpdateFolderName moved or created a folder; RollBackFolderRename acts only
        ''' while it is set and clears it after moving the folder back.
        ''' </summary>
        Private m_blnFolderRenamed As Boolean

        ''' <summary>
        ''' The RecordType_ID value for which the date of birth is added to the folder name.
        ''' </summary>
        Private Const RECORDTYPE_CLIENT As Integer = 1
#Region "Properties"
        Public ReadOnly Property FolderName() As String
            Get
                Return m_strFolderName
            End Get
        End Property
        Public ReadOnly Property DocumentsFolderID() As String
            Get
                Return m_strDocumentsFolderID
            End Get
        End Property
        Public ReadOnly Property CLID() As String
            Get
                Return m_strCLID
            End Get
        End Property
        Public ReadOnly Property FolderPath() As String
            Get
                Return m_strFolderPath
            End Get
        End Property
#End Region
#Region "Friend Functionality"
        Private Function AddDocumentFolderToDatabase(ByRef DocumentsFolderID As String, ByVal CLID As String, Optional ByVal DBFolderName As String = "") As Boolean
            Dim blnResult As Boolean = False
            Dim objDataSet As DataSet = Nothing
            Dim strFolderName As String = ""
            Dim blnValue As Boolean = False

            Try
                ' A blank or whitespace DBFolderName falls back to the FolderName property, so
                ' callers that omit it rely on a name already set by GetFoldernameForClient or
                ' Refresh.
                If DBFolderName.Trim.Length > 0 Then
                    strFolderName = DBFolderName
                Else
                    strFolderName = FolderName
                End If

                With SQLFunctions
                    InitializeIDbDataParamters(3)
                    ' Parameters are filled only for the SQL provider; for any other provider the
                    ' three slots stay as InitializeIDbDataParamters left them.
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@DocumentPersonalID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, DocumentsFolderID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, CLID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@FolderName", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, strFolderName)
                    End Select
                    If UseTransactions = True Then
                        blnResult = InsertData(CommandType.StoredProcedure, "cs4_InsertDocumentsFolder", IDBDataParameter, objDataSet)
                    Else
                        blnResult = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertDocumentsFolder", IDBDataParameter, objDataSet)
                    End If
                    If blnResult = True Then
                        If SQLFunctions.HasData(objDataSet, 0) Then
                            DocumentsFolderID = CStr(SQLFunctions.GetFieldValue(objDataSet, "DocumentsFolder_ID"))
                        End If
                        blnValue = True
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return blnValue
        End Function
        ''' <summary>
        ''' Builds the client's folder name from a join of T_Client and T_Contact and stores it in
        ''' m_strFolderName, reading the first row only. Throws when no row is found, so a False
        ''' result means the display name was blank.
        ''' </summary>
        Private Function GetFoldernameForClient(ByVal CLID As String) As Boolean
            Dim blnReturn As Boolean = False
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    'We now need to get the folder name for the client that is : Client name + (DOB)
                    Dim strSQL As String = "select * from T_Client INNER JOIN T_Contact ON T_Client.CLID = T_Contact.CLID  WHERE T_Client.CLID = @CLID"
                    InitializeIDbDataParamters(1)
                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, CLID)
                    If UseTransactions Then
                        objDataSet = GetDataSet(CommandType.Text, strSQL, IDBDataParameter, "")
                    Else
                        objDataSet = GetDataSet(Token, CommandType.Text, strSQL, IDBDataParameter, "")
                    End If
                    If SQLFunctions.HasData(objDataSet, 0) Then
                        'if an individual then add the date of birth. Where there is no date of birth then ignore it and only use the client name
                        If CDbl(SQLFunctions.GetFieldValue(objDataSet, "RecordType_ID").ToString()) = RECORDTYPE_CLIENT Then
                            ' These two dates are treated as a missing date of birth, and the
                            ' folder is then named after the display name alone.
                            If ((CDate(SQLFunctions.GetFieldValue(objDataSet, "DOB")) <> CDate("12:00 PM")) And (CDate(SQLFunctions.GetFieldValue(objDataSet, "DOB")) <> CDate("12:00:00 AM"))) Then
                                ' For example, display name Client A with a date of birth of 5
                                ' March 1980 gives Client A (05-03-1980).
                                m_strFolderName = SQLFunctions.GetFieldValue(objDataSet, "DisplayName").ToString() + " (" + FormatDateCharacters(CDate(SQLFunctions.GetFieldValue(objDataSet, "DOB"))) + ")"
                            Else
                                m_strFolderName = SQLFunctions.GetFieldValue(objDataSet, "DisplayName").ToString()
                            End If
                        Else
                            m_strFolderName = SQLFunctions.GetFieldValue(objDataSet, "DisplayName").ToString()
                        End If
                        ' Trimming before the length test means a display name made only of spaces
                        ' yields False rather than an all-space folder name.
                        m_strFolderName = m_strFolderName.Trim

                        blnReturn = m_strFolderName.Length > 0
                    Else
                        ' A missing client or contact row stops folder creation here, before any
                        ' directory is made.
                        Throw New Exception("Unable to retrieve Client details to create the folder")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            Finally
                objDataSet = Nothing
            End Try
            Return blnReturn
        End Function
#End Region

#Region "Public Functionality"
        ''' <summary>
        ''' Adds a record for this CLID that uses whatever name FolderName currently holds, from
        ''' Refresh or the name lookup, without touching the file system.
        ''' </summary>
        Public Function UseFolderOfDifferentClient(ByRef DocumentsFolderID As String, ByVal CLID As String) As Boolean
            Dim blnReturn As Boolean = False
            Try
                blnReturn = AddDocumentFolderToDatabase(DocumentsFolderID:=DocumentsFolderID, CLID:=CLID)
            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try
            Return blnReturn
        End Function
        ''' <summary>
        ''' Creates a folder with a caller-supplied name directly under the base path, writes its
        ''' Spotlight.ini and inserts the record with that name. A name that resolves outside the
        ''' base path, such as ..\Other, is rejected before anything is created.
        ''' </summary>
        Public Function CreateCustomFolder(ByRef DocumentsFolderID As String, ByVal CLID As String, ByVal FolderName As String) As Boolean
            Dim strMainFolderPath As String
            Dim blnReturn As Boolean = False
            Try
                Dim strBaseFolder As String = GetDocumentsFolderPath()
                strMainFolderPath = strBaseFolder & "\" & FolderName
                If Not IsInsideBaseFolder(strBaseFolder, strMainFolderPath) Then
                    Throw New Exception("The folder name is not valid for the Client Document Folder Path")
                End If
                ' An existing directory makes the method return False without error and without
                ' writing an ini file or record.
                If Directory.Exists(strMainFolderPath) = False Then
                    Directory.CreateDirectory(strMainFolderPath)
                    CreateIniFile(strMainFolderPath, CLID)
                    blnReturn = AddDocumentFolderToDatabase(DocumentsFolderID:=DocumentsFolderID, CLID:=CLID, DBFolderName:=FolderName)
                End If
            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try
            Return blnReturn
        End Function
        ''' <summary>
        ''' Creates the client's folder and its record only when no record exists yet for this
        ''' object's ParentKey and the incoming DocumentsFolderID is blank; if either condition
        ''' fails, the already-exists error is raised. On success the ByRef ID receives the new
        ''' record's ID.
        ''' </summary>
        Public Function CreateDocumentsFolder(ByRef DocumentsFolderID As String, ByVal CLID As String) As Boolean
            Dim objds As DataSet = Nothing
            Dim blnReturn As Boolean = False

            Try
                With SQLFunctions
                    ' Cleared so that the catch blocks delete nothing unless CreateWindowsFolder
                    ' makes a new directory during this call.
                    m_blnFolderCreated = False

                    ' This is the same lookup Refresh makes by default: any record for ParentKey
                    ' with the ID 0.
                    objds = GetDocumentsFolder(DocumentsFolderID:="0")
                    If SQLFunctions.HasData(objds, 0) = False Then
                        If (DocumentsFolderID Is Nothing) OrElse (DocumentsFolderID.Trim.Length = 0) Then
                            If CreateWindowsFolder(CLID) = True Then
                                blnReturn = AddDocumentFolderToDatabase(DocumentsFolderID, CLID)
                            End If
                        Else
                            Throw New Exception("Unable to create Client folder as a Client folder already exists")
                        End If
                    Else
                        Throw New Exception("Unable to create Client folder as a Client folder already exists")
                    End If
                End With
            Catch folderExistsDifferentClientException As SpotlightClientSerivcesFolderExistsForDifferentClient
                ' Removes a newly created directory when a later step, such as the database
                ' insert, fails. If CreateWindowsFolder failed itself, its own cleanup already
                ' cleared the flag, so this second call deletes nothing. The exception is rethrown
                ' unchanged so callers can still catch its type.
                DeleteFolder()
                Throw folderExistsDifferentClientException

            Catch ex As Exception
                DeleteFolder()
                ' Other errors are wrapped in a plain Exception whose message is the full text of
                ' the original, including its stack trace.
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function
        Public Function GetDocumentsFolder(Optional ByVal DocumentsFolderID As String = "0") As DataSet
            Dim objds As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(2)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, ParentKey)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@DocumentsFolderID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD255, DocumentsFolderID)
                    End Select
                    If UseTransactions = True Then
                        objds = GetDataSet(CommandType.StoredProcedure, "cs4_GetDocumentsFolder", IDBDataParameter, "DocumentsFolder")
                    Else
                        objds = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetDocumentsFolder", IDBDataParameter, "DocumentsFolder")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return objds
        End Function
        Private Function GetDocumentsFolderPath() As String
            Try
                ' Reads the base path from the current user's registry under the VB and VBA
                ' Program Settings key; every path in this class is built by appending a backslash
                ' and a folder name to this value.
                Return Spotlight.Win32.RegistryFunctions.GetKeyValue(Registry.CurrentUser, "Software\VB and VBA Program Settings\Spotlight\Options", "DocumentsFolderPath", True)
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
        End Function
        ''' <summary>
        ''' Resolves both paths with GetFullPath so that .. segments are applied before comparing.
        ''' With base C:\Docs, the name Client A gives C:\Docs\Client A and passes. The name
        ''' ..\Other gives C:\Other and fails, and C:\Docs2 fails the prefix test against C:\Docs\.
        ''' A blank name resolves to the base itself and fails the length test.
        ''' </summary>
        Private Function IsInsideBaseFolder(ByVal BaseFolder As String, ByVal TargetPath As String) As Boolean
            ' Adding a separator before resolving, and again if it is missing, makes the prefix
            ' end at a folder boundary.
            Dim strBase As String = Path.GetFullPath(BaseFolder & "\")
            If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                strBase = strBase & Path.DirectorySeparatorChar
            End If
            Dim strTarget As String = Path.GetFullPath(TargetPath)
            ' The prefix test ignores case, as Windows paths do.
            Return strTarget.Length > strBase.Length AndAlso strTarget.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        End Function
        ''' <summary>
        ''' Removes the directory recorded in m_strDeleteFolder only when m_blnFolderCreated is set,
        ''' and clears the flag so that repeated calls from nested catch blocks do nothing. Only
        ''' files directly inside are deleted before the non-recursive Directory.Delete, which
        ''' covers a folder holding just the ini written here.
        ''' </summary>
        Private Sub DeleteFolder()
            Dim arr As Array
            Dim i As Integer

            Try
                If m_blnFolderCreated = True Then
                    arr = Directory.GetFiles(m_strDeleteFolder)
                    If arr.Length > 0 Then
                        For i = (arr.Length - 1) To 0 Step -1
                            File.Delete(CStr(arr.GetValue(i)))
                        Next
                    End If

                    Directory.Delete(m_strDeleteFolder)
                    m_blnFolderCreated = False
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
        End Sub
        ''' <summary>
        ''' Returns the date as dd-MM-yyyy text for the folder name, for example 05-03-1980. If the
        ''' date's default string already equals that text, the result is an empty string instead.
        ''' </summary>
        Private Function FormatDateCharacters(ByVal DateToFormat As Date) As String

            Dim strReturnDate As String = ""
            Try
                If DateToFormat.ToString = Format(DateToFormat, "dd-MM-yyyy").ToString() Then
                Else
                    strReturnDate = Format(DateToFormat, "dd-MM-yyyy")
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return strReturnDate
        End Function
        'Creates a windows folder for a client NOT group
        Private Function CreateWindowsFolder(ByVal CLID As String) As Boolean
            ' Reuses or creates the directory named by GetFoldernameForClient under the base path,
            ' returning True when the folder is ready for a record. An existing folder is reused
            ' only when its Spotlight.ini holds this CLID and the name is not already in the
            ' database. A reused folder is never marked for deletion, so a later failure leaves it
            ' in place.
            Dim blnReturn As Boolean = False
            Dim strBaseFolder As String
            Dim strMainFolderPath As String
            Dim blnExists As Boolean
            Dim blnCheck As Boolean
            Dim strCLID As String

            Try
                With SQLFunctions
                    ' The flag is cleared first so that DeleteFolder only removes a folder made by
                    ' this call.
                    m_blnFolderCreated = False
                    strBaseFolder = GetDocumentsFolderPath()
                    If strBaseFolder.Trim.Length = 0 Then
                        Throw New Exception("Unable to retrieve Client Document Folder Path")
                    End If
                    'this function calculates the folder name based on client type.
                    If GetFoldernameForClient(CLID) Then
                        ' A blank client name skips all of this and returns False with nothing
                        ' created.
                        strMainFolderPath = strBaseFolder + "\" + FolderName
                        If Not IsInsideBaseFolder(strBaseFolder, strMainFolderPath) Then
                            Throw New Exception("The folder name is not valid for the Client Document Folder Path")
                        End If

                        If Directory.Exists(strMainFolderPath) = True Then
                            If File.Exists(strMainFolderPath + "\Spotlight.ini") = True Then
                                ' The ini value keeps its braces, so it is compared against the
                                ' CLID wrapped the same way CreateIniFile writes it.
                                strCLID = GetCLIDfromIni(strMainFolderPath)
                                If strCLID = "{" + CLID + "}" Then
                                    'If folder name already present in the database then unable to create windows folder
                                    blnCheck = CheckIfFolderNameExists(FolderName, blnExists, CLID)
                                    ' blnCheck is False only if the check could not finish;
                                    ' blnExists says whether the name is already recorded.
                                    If blnCheck = True Then
                                        If blnExists = False Then
                                            m_blnFolderCreated = False
                                            blnReturn = True
                                        Else
                                            'Unable to create windows folder as foldername already exists in the database
                                            Throw New Exception("A folder with the name already exists in the DB")
                                        End If
                                    Else
                                        'unable to check the database if folder name already exists
                                        Throw New Exception("were unable to check the database for the folder name")
                                    End If
                                Else
                                    ' Carries the CLID read from the ini, braces included, and the
                                    ' folder name to the caller.
                                    Throw New SpotlightClientSerivcesFolderExistsForDifferentClient("A folder exists but it is for a different client", strCLID, FolderName)
                                End If
                            Else
                                'An existing folder and ini file not created. Something unknown
                                Throw New Exception("A folder with the name exists")
                            End If
                        Else
                            ' The path and flag are set right after creation, so that a failure in
                            ' CreateIniFile or in the caller's database insert removes this
                            ' directory.
                            Directory.CreateDirectory(strMainFolderPath)
                            m_strDeleteFolder = strMainFolderPath
                            m_blnFolderCreated = True
                            If CreateIniFile(strMainFolderPath, CLID) Then
                                blnReturn = True
                            End If
                        End If
                    End If
                End With
            Catch folderExistsDifferentClientException As SpotlightClientSerivcesFolderExistsForDifferentClient
                ' DeleteFolder here removes only a directory this call created; a reused folder
                ' has the flag cleared and is kept.
                DeleteFolder()
                Throw folderExistsDifferentClientException
            Catch ex As Exception
                DeleteFolder()
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function
        ''' <summary>
        ''' Writes Spotlight.ini, replacing any existing file. Returns True even when Folder is
        ''' empty and nothing is written. On error it removes a folder this instance just created
        ''' before rethrowing.
        ''' </summary>
        Private Function CreateIniFile(ByVal Folder As String, ByVal CLID As String) As Boolean
            Dim blnReturn As Boolean = False

            Try
                If Folder <> "" Then
                    Dim fs As FileStream = New FileStream(Folder + "\Spotlight.ini", FileMode.Create, FileAccess.Write)
                    Dim streamOut As StreamWriter = New StreamWriter(fs)

                    ' WriteLine adds a final line break, so the file holds two lines: [CLID] and
                    ' the CLID in braces.
                    streamOut.WriteLine("[CLID]" + vbCrLf + "{" + CLID + "}")

                    streamOut.Close()
                    streamOut = Nothing
                    fs = Nothing

                    File.SetAttributes(Folder + "\Spotlight.ini", CType(0, FileAttributes))
                End If
                blnReturn = True
            Catch ex As Exception
                DeleteFolder()
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function
        'Function reads an ini file to get the CLID from the CLID setting
        Private Function GetCLIDfromIni(ByVal Folder As String) As String
            ' Returns the trimmed text of the last line that starts with a brace, braces included,
            ' or an empty string when the folder is blank or no such line exists; the section
            ' header is not checked.
            Dim Records As String = ""
            Dim strContent As String = ""
            Dim fs As FileStream
            Dim sr As StreamReader

            Try
                If Folder.Trim.Length > 0 Then
                    fs = New FileStream(Folder + "\Spotlight.ini", FileMode.Open, FileAccess.Read)
                    sr = New StreamReader(fs)
                    Do While sr.Peek() >= 0
                        strContent = sr.ReadLine
                        If strContent.StartsWith("{") = True Then
                            Records = strContent.Trim
                        End If
                    Loop
                    sr.Close()
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            Finally
                fs = Nothing
                sr = Nothing
            End Try
            Return Records
        End Function
        'function checks if folder contains recent version of the folder name
        Public Function CheckIfFolderNameExists(ByVal FolderName As String, ByRef Exists As Boolean, ByVal CLID As String) As Boolean
            ' Runs cs3_CheckIfFolderNameExists and sets Exists when the Number column of the first
            ' row is above zero. The return value only reports that the query ran: an empty result
            ' leaves Exists False and still returns True.
            Dim objDataset As DataSet = Nothing
            Dim blnReturn As Boolean = False
            Exists = False

            Dim blnDone As Boolean = False
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(2)
                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@FolderName", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD50, FolderName)
                    IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD50, CLID)
                    If UseTransactions = True Then
                        objDataset = GetDataSet(CommandType.StoredProcedure, "cs3_CheckIfFolderNameExists", IDBDataParameter, "")
                    Else
                        objDataset = GetDataSet(Token, CommandType.StoredProcedure, "cs3_CheckIfFolderNameExists",
                                                IDBDataParameter, "")
                    End If
                    If SQLFunctions.HasData(objDataset, 0) Then
                        Exists = Convert.ToInt32(SQLFunctions.GetFieldValue(objDataset, "Number")) > 0
                    End If
                    blnDone = True
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return blnDone
        End Function
        'Function will return false if failed to update folder path becuase it does not have permission to do so for the
        'folder name due to incorrect code for CLID and GroupCLID  
        Public Function UpdateFolderName(ByVal GroupCLID As String, ByVal CLID As String) As Boolean
            ' Renames the client's directory to the name computed from current client details,
            ' then stores that name in the record. Returns False when the base path is blank, or
            ' when the database update reports failure, after moving the folder back. If a
            ' directory with the new name already exists, or no name is stored, nothing moves and
            ' True is returned without a database update.
            Dim blnReturn As Boolean
            Dim strCurrentFolderName As String
            Dim strMainFolderPath As String
            Dim strOrigFolderName As String
            Try
                blnReturn = False
                m_blnFolderRenamed = False
                ' Or evaluates both sides, so neither ID may be Nothing when the trims run.
                If CLID.Trim().Length = 0 Or GroupCLID.Trim().Length = 0 Then
                    Throw New Exception("Either the CLID or the GroupCLID is missing.")
                End If
                strMainFolderPath = GetDocumentsFolderPath()
                If strMainFolderPath.Trim.Length = 0 Then Exit Try
                strCurrentFolderName = CalcFolderDisplayName(CLID, GroupCLID)

                'Build the folder for contact's original display name, add into the client database for the original display 
                'name, if folder name is exist then skip rename folder name process. At that case will return false 
                'because of did not have permission process for the new display name
                Refresh("0")
                ' The stored name is captured here because the create branch below replaces
                ' FolderName through GetFoldernameForClient.
                strOrigFolderName = FolderName

                If strCurrentFolderName.Trim.Length > 0 Then
                    'only update the windows folder name when the orig folder name it not the same as the current folder name for the unique client 
                    If (Trim(strOrigFolderName) <> "") Then
                        If Directory.Exists(strMainFolderPath + "\" + strOrigFolderName) = True Then
                            ' Checked before the move so that a computed name containing .. cannot
                            ' move the folder outside the base path.
                            If Not IsInsideBaseFolder(strMainFolderPath, strMainFolderPath + "\" + strCurrentFolderName) Then
                                Throw New Exception("The folder name is not valid for the Client Document Folder Path")
                            End If
                            'Check the current folder name is same as orig folder name due to same client type and same name. if so then will not update
                            If Directory.Exists(strMainFolderPath + "\" + strCurrentFolderName) = False Then
                                Directory.Move(strMainFolderPath + "\" + strOrigFolderName, strMainFolderPath + "\" + strCurrentFolderName)
                                m_blnFolderRenamed = True
                            End If
                        Else
                            ' The flag takes CreateWindowsFolder's result, which is also True when
                            ' it reuses an existing folder holding this CLID.
                            m_blnFolderRenamed = CreateWindowsFolder(CLID)
                            'if folder to be renamed does not exist then create new windows folder with new updated folder name
                            strCurrentFolderName = FolderName
                        End If
                    End If


                    If m_blnFolderRenamed = True Then
                        If UpdateFolderNameInDB(strCurrentFolderName, CLID) = False Then
                            ' The rollback moves the directory back only while m_blnFolderRenamed
                            ' is still set, so it does nothing if UpdateFolderNameInDB already
                            ' undid the move.
                            RollBackFolderRename(strOrigFolderName, strCurrentFolderName)
                        Else
                            blnReturn = True
                        End If
                    Else
                        blnReturn = True
                    End If
                Else
                    Throw New Exception("The new folder name is returned as an empte string. This can because you have used a wrong GroupCLID or CLID.")
                End If
            Catch folderExistsDifferentClientException As SpotlightClientSerivcesFolderExistsForDifferentClient
                'when we create the folder after rename, if it finds a folder of different client having this folder name 
                'then we restore the original folder name (before the rename)
                RollBackFolderRename(strOrigFolderName, strCurrentFolderName)
                Throw folderExistsDifferentClientException

            Catch ex As Exception
                'Roll back the current folder name to the old name
                RollBackFolderRename(strOrigFolderName, strCurrentFolderName)
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function
        ''' <summary>
        ''' Writes the new name for this CLID through cs3_UpdateDocumentsFolder and returns
        ''' UpdateData's result. The caller rolls back on a False result; the catch below handles an
        ''' exception.
        ''' </summary>
        Private Function UpdateFolderNameInDB(ByVal Folder As String, ByVal CLID As String) As Boolean
            Dim blnReturn As Boolean = False

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(2)
                    IDBDataParameter(0) = SQLFunctions.InitializeParameter("@FolderName", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD50, Folder)
                    IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, dbVarcharLengths.CHARACTERFIELD50, CLID)
                    If UseTransactions = True Then
                        blnReturn = UpdateData(CommandType.StoredProcedure, "cs3_UpdateDocumentsFolder", IDBDataParameter)
                    Else
                        blnReturn = UpdateData(Token, CommandType.StoredProcedure, "cs3_UpdateDocumentsFolder", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                ' After a rename, FolderName still holds the name loaded before it, so this moves the
                ' folder back and clears the rename flag before the caller's own rollback runs. After
                ' a create it already holds the new name, and nothing is moved.
                If FolderName <> Folder Then
                    RollBackFolderRename(FolderName, Folder)
                End If
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function
        'When called, will roll back windows folder name
        Private Sub RollBackFolderRename(ByVal OrigFolderName As String, ByVal CurrentFoldername As String)
            ' Moves the current directory back to the original name only when the rename flag is
            ' set, the original name is not blank and the current directory still exists; the flag
            ' is cleared only after a successful move.
            Dim strMainFolderPath As String
            Try
                If m_blnFolderRenamed = True Then
                    strMainFolderPath = GetDocumentsFolderPath()
                    'Check if Orginal folder name exists. If so then check if Current folder name exists if so then rename it back to Orginal folder name
                    If OrigFolderName.Trim.Length > 0 Then
                        If Directory.Exists(strMainFolderPath + "\" + CurrentFoldername) = True Then
                            Directory.Move(strMainFolderPath + "\" + CurrentFoldername, strMainFolderPath + "\" + OrigFolderName)
                            m_blnFolderRenamed = False
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
        End Sub
        'Check the db folder name to the current folder name
        ' return -1 - not processed 
        ' return 0 - folder is current
        ' return 1 - folder is out of date
        ' return 2 - no document folder name
        ' return 3 - folder is out of date, folder does not exist in the file system
        ' return 4 - folder is current, folder does not exist in the file system
        Public Function CheckIfFolderNameOutdated(ByVal CLID As String, ByVal GroupCLID As String) As Integer
            ' Compares the trimmed stored name, loaded by Refresh, with the name computed from
            ' current client details, then checks whether the stored name's directory exists. For
            ' example, stored Client A and computed Client A (05-03-1980) give 1 with the folder
            ' present, or 3 if it is absent. Equal names give 0 or 4, and no stored name gives 2.
            Dim iRetVal As Integer = -1
            Dim strCurrentFolderName As String
            Dim strMainFolderPath As String
            Dim strOrigFolderName As String
            Try
                If CLID.Trim().Length = 0 Or GroupCLID.Trim().Length = 0 Then
                    Throw New Exception("Either the CLID or the GroupCLID is missing.")
                End If

                strMainFolderPath = GetDocumentsFolderPath()
                strCurrentFolderName = CalcFolderDisplayName(CLID, GroupCLID)
                'Get the original folder name from the client database tables
                Refresh("0")
                strOrigFolderName = FolderName
                ' Refresh leaves FolderName unchanged when no record is found, so it may still be
                ' Nothing; this turns that into an empty string before trimming.
                strOrigFolderName = CStr(IIf(strOrigFolderName Is Nothing, "", strOrigFolderName))
                'if no original folder name, means no document folder name
                If strOrigFolderName.Trim.Length > 0 Then
                    'Check if the orginal folder name is same as the Folder name. if so then no change is needed to the current folder name
                    If strOrigFolderName.Trim <> strCurrentFolderName.Trim Then
                        iRetVal = 1
                        'if the current folder name is not exist then update iRetVal = 3
                        If Directory.Exists(strMainFolderPath + "\" + strOrigFolderName) = False Then
                            iRetVal = 3
                        End If
                    Else
                        iRetVal = 0
                        If Directory.Exists(strMainFolderPath + "\" + strOrigFolderName) = False Then
                            iRetVal = 4  'folder is current but the directory does not exist
                        End If
                    End If
                Else
                    iRetVal = 2
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return iRetVal
        End Function
        ''' <summary>
        ''' Builds the same name format as GetFoldernameForClient, but from Client and Individual
        ''' objects refreshed by group and client ID, sharing this object's transaction or token.
        ''' Returns an empty string when the client cannot be loaded, or when a record type 1 client
        ''' has no loadable individual details; UpdateFolderName treats that empty result as an
        ''' error.
        ''' </summary>
        Private Function CalcFolderDisplayName(ByVal CLID As String, ByVal GroupCLID As String) As String
            Dim objClient As Client.Client
            Dim objClientPerson As Client.Individual
            Dim strReturnValue As String = ""
            Dim strFolderName As String = ""
            Try
                'We now need to get the folder name for the client that is : Client name + (DOB)
                If UseTransactions = True Then
                    objClient = New Client.Client(DataTransaction)
                Else
                    objClient = New Client.Client(Token, LogTrace)
                End If

                If objClient.Refresh(GroupCLID, CLID) Then
                    'if required. get the date of birth. Where there is no date of birth then ignore it and only use the client name
                    If objClient.RecordTypeID = RECORDTYPE_CLIENT Then
                        If UseTransactions = True Then
                            objClientPerson = New Client.Individual(DataTransaction)
                        Else
                            objClientPerson = New Client.Individual(Token, LogTrace)
                        End If
                        If objClientPerson.Refresh(GroupCLID, CLID) Then
                            If ((objClientPerson.DateOfBirth <> CDate("12:00 PM")) And (objClientPerson.DateOfBirth <> CDate("12:00:00 AM"))) Then
                                strFolderName = objClient.DisplayName.Trim + " (" + FormatDateCharacters(objClientPerson.DateOfBirth) + ")"
                            Else
                                strFolderName = objClient.DisplayName.Trim
                            End If
                        End If
                    Else
                        strFolderName = objClient.DisplayName.Trim
                    End If
                    strReturnValue = strFolderName
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            Finally
                objClient = Nothing
                objClientPerson = Nothing
            End Try
            Return strReturnValue
        End Function
        ''' <summary>
        ''' Copies the record's ID and folder name into the fields; FolderPath receives the base
        ''' path from the registry, not the full folder path.
        ''' </summary>
        Private Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean
            Dim blnReturn As Boolean = False
            Try
                With SQLFunctions
                    m_strDocumentsFolderID = SQLFunctions.GetFieldValue(objDataRow, "DocumentsFolder_ID").ToString()
                    m_strFolderName = CStr(SQLFunctions.GetFieldValue(objDataRow, "FolderName"))
                    m_strFolderPath = GetDocumentsFolderPath()
                    blnReturn = True
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
            Return blnReturn
        End Function

        ''' <summary>
        ''' Loads the record for ParentKey and the given ID into the properties. Returns False and
        ''' leaves the fields as they were when no row comes back, so callers cannot assume
        ''' FolderName was cleared.
        ''' </summary>
        Public Function Refresh(Optional ByVal DocumentFolderID As String = "0") As Boolean
            Dim objds As DataSet = Nothing
            Dim blnReturn As Boolean = False
            Try
                objds = GetDocumentsFolder(DocumentsFolderID:=DocumentFolderID)
                If SQLFunctions.HasData(objds, 0) Then
                    blnReturn = SetPropertyValues(objds.Tables(0).Rows(0))
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            Finally
                objds = Nothing
            End Try
            Return blnReturn
        End Function
#End Region

#Region "New + Initialise"
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal CLID As String)
            MyBase.New(Token, LogTrace, CLID)
        End Sub
        ''' <summary>
        ''' The DataTransaction-based overload; CalcFolderDisplayName also builds its Client objects
        ''' from DataTransaction when UseTransactions is True.
        ''' </summary>
        Public Sub New(ByVal Transaction As Data.DataTransaction, ByVal CLID As String)
            MyBase.New(Transaction, CLID)
        End Sub

#End Region


    End Class
End Namespace
