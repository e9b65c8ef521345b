Imports System.Data.SqlClient
Imports Spotlight.Data

Namespace ClientServices.Documents
    ''' <summary>
    ''' Holds one personal document record, loads it from and writes it back to the database through
    ''' stored procedures run by the DataServices base, and tracks unsaved edits with the base
    ''' IsDirty flag. Refresh records the three key values, calls GetDocumentStores, then copies the
    ''' returned fields into the properties through SetPropertyValues. Because every property setter
    ''' marks the object dirty, Refresh clears IsDirty only after that copy, and Update sends the
    ''' current values to UpdateDocumentStore only while the flag is set. CreateDocumentStore
    ''' inserts a record and passes the new ID back by reference, while CreateDocumentStore2 returns
    ''' that ID directly. Each data method rethrows any failure as a plain Exception carrying the
    ''' original's text.
    ''' </summary>
    <Serializable()> _
    Public Class DocumentPersonal
        Inherits DataServices

#Region " Private Member Declarations "

        ''' <summary>
        ''' Key of the record. Set only by Refresh and exposed read-only, so a caller cannot change
        ''' which row Update writes to.
        ''' </summary>
        Private m_strDocumentPersonalID As String
        Private m_strCLID As String
        ''' <summary>
        ''' Stored as Long but narrowed with CInt on Update and bound as a 4-byte Int.
        ''' </summary>
        Private m_lngDocType_ID As Long
        Private m_strDocumentPath As String
        Private m_strDescription As String
        Private m_strsPrivate As String
        Private m_strPrivatePassword As String
        ''' <summary>
        ''' Both dates are kept as strings and bound to DateTime parameters, so they must be text
        ''' the provider can convert to a date.
        ''' </summary>
        Private m_strDateCreated As String
        Private m_strDateAccessed As String
        Private m_strContent As String
        Private m_strShowWithApplication As String
        Private m_strUserID As String
        Private m_lngReportID As Long

#End Region

#Region " Public Members "

        ''' <summary>
        ''' Unlike the string properties, this setter stores the value as given, with no trimming or
        ''' null handling.
        ''' </summary>
        Public Property ReportID() As Long
            Get
                Return m_lngReportID
            End Get
            Set(ByVal Value As Long)
                m_lngReportID = Value
                ' Any assignment sets the flag, even one that repeats the current value, which is
                ' why Refresh must reset it after loading.
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property UserID() As String
            Get
                Return m_strUserID
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes an empty string before Trim, so the getter never returns Nothing
                ' once the setter has run; the same pattern is used by every string setter below.
                m_strUserID = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property ShowWithApplication() As String
            Get
                Return m_strShowWithApplication
            End Get
            Set(ByVal Value As String)
                m_strShowWithApplication = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property Content() As String
            Get
                Return m_strContent
            End Get
            Set(ByVal Value As String)
                ' Trimming also applies to the document text, so leading and trailing whitespace
                ' in the content is not kept.
                m_strContent = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property DateAccessed() As String
            Get
                Return m_strDateAccessed
            End Get
            Set(ByVal Value As String)
                m_strDateAccessed = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property DateCreated() As String
            Get
                Return m_strDateCreated
            End Get
            Set(ByVal Value As String)
                m_strDateCreated = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property PrivatePassword() As String
            Get
                Return m_strPrivatePassword
            End Get
            Set(ByVal Value As String)
                ' Bound with a size of 50, smaller than the 255 used for the other text
                ' parameters.
                m_strPrivatePassword = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property sPrivate() As String
            Get
                Return m_strsPrivate
            End Get
            Set(ByVal Value As String)
                m_strsPrivate = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property Description() As String
            Get
                Return m_strDescription
            End Get
            Set(ByVal Value As String)
                m_strDescription = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        Public Property DocumentPath() As String
            Get
                Return m_strDocumentPath
            End Get
            Set(ByVal Value As String)
                m_strDocumentPath = CType(IIf(Value Is Nothing, "", Value), String).Trim
                MyBase.IsDirty = True
            End Set
        End Property
        ''' <summary>
        ''' The three read-only keys have no setters, so they do not affect IsDirty and are filled
        ''' only by Refresh.
        ''' </summary>
        Public ReadOnly Property DocTypeID() As Long
            Get
                Return m_lngDocType_ID
            End Get
        End Property
        Public ReadOnly Property CLID() As String
            Get
                Return m_strCLID
            End Get
        End Property
        Public ReadOnly Property DocumentPersonalID() As String
            Get
                Return m_strDocumentPersonalID
            End Get
        End Property

#End Region

#Region " Data Access Functions "

        ''' <summary>
        ''' Convenience wrapper that returns the new record's ID instead of a Boolean. The local ID
        ''' starts empty and is filled through the ByRef argument, so an empty string comes back
        ''' when the insert reports failure or returns no row.
        ''' </summary>
        Public Function CreateDocumentStore2(ByVal CLID As String, ByVal DocType_ID As Integer, ByVal DocumentPath As String, ByVal Description As String, _
        ByVal sPrivate As String, ByVal PrivatePassword As String, ByVal DateCreated As String, ByVal DateAccessed As String, ByVal Content As String, _
        ByVal ShowWithApplication As String, ByVal UserID As String, ByVal ReportID As Integer) As String
            Dim strDocumentPersonalID As String = ""

            Try
                Dim sRet As String = CreateDocumentStore(strDocumentPersonalID, CLID, DocType_ID, DocumentPath, Description, _
            sPrivate, PrivatePassword, DateCreated, DateAccessed, Content, ShowWithApplication, UserID, ReportID)

                CreateDocumentStore2 = strDocumentPersonalID
            Catch ex As Exception
                ' Wrapping in a new Exception drops the original exception type; callers see only
                ' the text from ex.ToString, including its stack trace.
                Throw New Exception(ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Inserts through cs4_InsertDocumentStore. DocumentPersonalID is sent in and, on success,
        ''' overwritten with the DocumentPersonal_ID value of the row that comes back.
        ''' </summary>
        Public Function CreateDocumentStore(ByRef DocumentPersonalID As String, ByVal CLID As String, ByVal DocType_ID As Integer, ByVal DocumentPath As String, ByVal Description As String, _
        ByVal sPrivate As String, ByVal PrivatePassword As String, ByVal DateCreated As String, ByVal DateAccessed As String, ByVal Content As String, _
        ByVal ShowWithApplication As String, ByVal UserID As String, ByVal ReportID As Integer) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                With MyBase.SQLFunctions
                    ' Thirteen slots, one for each parameter assigned below; indexes 0 to 12 must
                    ' stay in step with this count.
                    InitializeIDbDataParamters(13)

                    ' The parameter array is filled only when the provider is SQL.
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@DocumentPersonalID", SqlDbType.VarChar, 255, DocumentPersonalID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@sDocPath", SqlDbType.VarChar, 255, DocumentPath)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Description", SqlDbType.VarChar, 255, Description)
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@DocType_ID", SqlDbType.Int, 4, DocType_ID)
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@ynPrivate", SqlDbType.Bit, 1, sPrivate)
                            IDBDataParameter(6) = SQLFunctions.InitializeParameter("@sprivpass", SqlDbType.VarChar, 50, PrivatePassword)
                            IDBDataParameter(7) = SQLFunctions.InitializeParameter("@dtCreate", SqlDbType.DateTime, 8, DateCreated)
                            IDBDataParameter(8) = SQLFunctions.InitializeParameter("@dtAccessed", SqlDbType.DateTime, 8, DateAccessed)
                            IDBDataParameter(9) = SQLFunctions.InitializeParameter("@Content", SqlDbType.Text, 16, Content)
                            IDBDataParameter(10) = SQLFunctions.InitializeParameter("@sShowWith", SqlDbType.VarChar, 255, ShowWithApplication)
                            IDBDataParameter(11) = SQLFunctions.InitializeParameter("@User_ID", SqlDbType.VarChar, 255, UserID)
                            IDBDataParameter(12) = SQLFunctions.InitializeParameter("@Group_ID", SqlDbType.Int, 4, ReportID)
                    End Select

                    ' Left unassigned here; it is read after InsertData returns, so the inserted
                    ' row comes back through this argument.
                    Dim UserDataSet As DataSet

                    If MyBase.InsertData(Me.Token, CommandType.StoredProcedure, "cs4_InsertDocumentStore", IDBDataParameter, UserDataSet) Then
                        ' When no row comes back, the caller's ID stays as passed in, but the
                        ' method still returns True because the insert itself succeeded.
                        If SQLFunctions.HasData(UserDataSet, 0) Then
                            DocumentPersonalID = CType(SQLFunctions.GetFieldValue(UserDataSet, "DocumentPersonal_ID"), String)
                        End If

                        bReturnValue = True
                    End If
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return bReturnValue
        End Function
        ''' <summary>
        ''' Sends all thirteen values to cs4_UpdateDocumentStore with the same parameter names,
        ''' types and order as the insert. The ID is passed ByRef but is not reassigned here.
        ''' </summary>
        Public Function UpdateDocumentStore(ByRef DocumentPersonalID As String, ByVal CLID As String, ByVal DocType_ID As Integer, ByVal DocumentPath As String, ByVal Description As String, _
            ByVal sPrivate As String, ByVal PrivatePassword As String, ByVal DateCreated As String, ByVal DateAccessed As String, ByVal Content As String, _
            ByVal ShowWithApplication As String, ByVal UserID As String, ByVal ReportID As Integer) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                With MyBase.SQLFunctions
                    InitializeIDbDataParamters(13)

                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@DocumentPersonalID", SqlDbType.VarChar, 255, DocumentPersonalID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@sDocPath", SqlDbType.VarChar, 255, DocumentPath)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Description", SqlDbType.VarChar, 255, Description)
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@DocType_ID", SqlDbType.Int, 4, DocType_ID)
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@ynPrivate", SqlDbType.Bit, 1, sPrivate)
                            IDBDataParameter(6) = SQLFunctions.InitializeParameter("@sprivpass", SqlDbType.VarChar, 50, PrivatePassword)
                            IDBDataParameter(7) = SQLFunctions.InitializeParameter("@dtCreate", SqlDbType.DateTime, 8, DateCreated)
                            IDBDataParameter(8) = SQLFunctions.InitializeParameter("@dtAccessed", SqlDbType.DateTime, 8, DateAccessed)
                            IDBDataParameter(9) = SQLFunctions.InitializeParameter("@Content", SqlDbType.Text, 16, Content)
                            IDBDataParameter(10) = SQLFunctions.InitializeParameter("@sShowWith", SqlDbType.VarChar, 255, ShowWithApplication)
                            IDBDataParameter(11) = SQLFunctions.InitializeParameter("@User_ID", SqlDbType.VarChar, 255, UserID)
                            IDBDataParameter(12) = SQLFunctions.InitializeParameter("@Group_ID", SqlDbType.Int, 4, ReportID)
                    End Select

                    ' The result depends only on whether UpdateData reports success; no data set
                    ' is read back.
                    If MyBase.UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_UpdateDocumentStore", IDBDataParameter) Then
                        bReturnValue = True
                    End If
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return bReturnValue
        End Function
        ''' <summary>
        ''' Runs the delete procedure through UpdateData, which is used here as the general
        ''' non-query call; the Boolean mirrors its result.
        ''' </summary>
        Public Function DeleteDocumentStore(ByVal DocumentPersonalID As String) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                With MyBase.SQLFunctions
                    InitializeIDbDataParamters(1)

                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@DocumentPersonalID", SqlDbType.VarChar, 255, DocumentPersonalID)
                    End Select

                    If MyBase.UpdateData(Me.Token, CommandType.StoredProcedure, "cs4_DeleteDocumentStore", IDBDataParameter) Then
                        bReturnValue = True
                    End If
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return bReturnValue
        End Function
        ''' <summary>
        ''' Returns the DocumentStore table from cs4_GetDocumentStores. DocumentPersonalID defaults
        ''' to "0" when the caller omits it, and any other value is passed through as given.
        ''' </summary>
        Public Function GetDocumentStores(ByVal CLID As String, ByVal DocType_ID As Integer, Optional ByVal DocumentPersonalID As String = "0") As DataSet
            Dim objDataSet As DataSet = Nothing

            Try
                With MyBase.SQLFunctions
                    InitializeIDbDataParamters(3)

                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' The CLID argument is bound to the parameter named @ID.
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@DocumentPersonalID", SqlDbType.VarChar, 255, DocumentPersonalID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@DocType", SqlDbType.Int, 4, DocType_ID)
                    End Select

                    objDataSet = MyBase.GetDataSet(Me.Token, CommandType.StoredProcedure, "cs4_GetDocumentStores", IDBDataParameter, "DocumentStore")
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return objDataSet
        End Function

#End Region

#Region " Control Functions "

        ''' <summary>
        ''' Copies the columns of the loaded data set into the properties through their setters, so
        ''' values are trimmed and nulls become empty strings. Bit and date columns become text
        ''' through CType, for example a true ynPrivate gives "True". The key properties are not
        ''' touched because Refresh has already set them.
        ''' </summary>
        Private Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean
            Dim bReturnValue As Boolean = False

            Try
                With MyBase.SQLFunctions
                    Me.UserID = CType(.GetFieldValue(objDataSet, "User_ID"), String)
                    Me.DocumentPath = CType(.GetFieldValue(objDataSet, "sDocPath"), String)
                    Me.Description = CType(.GetFieldValue(objDataSet, "Description"), String)
                    Me.sPrivate = CType(.GetFieldValue(objDataSet, "ynPrivate"), String)
                    Me.PrivatePassword = CType(.GetFieldValue(objDataSet, "sprivpass"), String)
                    Me.DateCreated = CType(.GetFieldValue(objDataSet, "dtCreate"), String)
                    Me.DateAccessed = CType(.GetFieldValue(objDataSet, "dtAccessed"), String)
                    Me.Content = CType(.GetFieldValue(objDataSet, "Content"), String)
                    Me.ShowWithApplication = CType(.GetFieldValue(objDataSet, "sShowWith"), String)
                    ' CType to Long throws if Group_ID is not numeric, and the Catch below wraps
                    ' that error.
                    Me.ReportID = CType(.GetFieldValue(objDataSet, "Group_ID"), Long)

                    bReturnValue = True
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return bReturnValue
        End Function

        ''' <summary>
        ''' Loads one record by client, document type and ID. DocType arrives as a string and is
        ''' converted to Long for the field and to Integer for the query, so a non-numeric value
        ''' throws before any query runs.
        ''' </summary>
        Public Function Refresh(ByVal CLID As String, ByVal DocType As String, ByVal DocumentPersonalID As String) As Boolean
            Dim bReturnValue As Boolean = False
            Dim objDataSet As DataSet

            Try
                ' The keys are stored before the query, so they keep the new values even when no
                ' row is found and the method returns False.
                m_strCLID = CLID
                m_strDocumentPersonalID = DocumentPersonalID
                m_lngDocType_ID = CType(DocType, Long)

                objDataSet = GetDocumentStores(CLID, CType(DocType, Integer), DocumentPersonalID)

                ' If no row is found, the properties and IsDirty keep their previous values.
                If SQLFunctions.HasData(objDataSet, 0) Then
                    If SetPropertyValues(objDataSet) Then
                        ' Cleared only after SetPropertyValues, whose setters have just set the
                        ' flag, so a freshly loaded record starts clean.
                        MyBase.IsDirty = False

                        bReturnValue = True
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                objDataSet = Nothing
            End Try

            Return bReturnValue
        End Function

        ''' <summary>
        ''' Writes the current property values back using the keys stored by Refresh. For example,
        ''' after Refresh and then Description = "x", IsDirty is True, the update runs and the flag
        ''' is cleared; a second call returns False without contacting the database.
        ''' </summary>
        Public Function Update() As Boolean
            Dim bReturnValue As Boolean = False

            Try
                ' A clean object returns False, the same result as a failed update, so callers
                ' cannot tell the two apart from the return value.
                If MyBase.IsDirty Then
                    ' CInt throws OverflowException for DocTypeID or ReportID values outside the
                    ' Integer range, and the Catch below wraps it.
                    If UpdateDocumentStore(DocumentPersonalID, CLID, CInt(DocTypeID), DocumentPath, Description, sPrivate, _
                        PrivatePassword, DateCreated, DateAccessed, Content, ShowWithApplication, UserID, CInt(ReportID)) Then

                        MyBase.IsDirty = False

                        bReturnValue = True
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return bReturnValue
        End Function

#End Region

#Region " New Constructor "

        ''' <summary>
        ''' The token and trace flag go to the base class; every data call above passes Me.Token
        ''' back to the base methods.
        ''' </summary>
        Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)

        End Sub

#End Region

    End Class
End Namespace
