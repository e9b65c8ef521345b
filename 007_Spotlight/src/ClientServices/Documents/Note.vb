Imports System.Data.SqlClient
Imports Spotlight.Data

Namespace ClientServices.Documents
    ''' <summary>
    ''' Keeps one note's fields in memory and saves them through stored procedures. Refresh loads a
    ''' row, the property setters mark the object dirty, and Update chooses insert or update by
    ''' ClassMode. Each data method fills the IDBDataParameter array for the SQL provider only. It
    ''' then calls the base class's Token overload, or the overload without a token when
    ''' UseTransactions is set.
    ''' </summary>
    <Serializable()> Public Class Note
        Inherits DataServices

#Region "Class Member Declarations"

        ''' <summary>
        ''' Client key, read-only outside the class. Refresh and SetPropertyValues set it, and for a
        ''' new note Update copies it from ParentKey.
        ''' </summary>
        Private m_strCLID As String
        ''' <summary>
        ''' Starts as a new GUID string in both constructors. Refresh, SetPropertyValues, or a
        ''' successful insert that returns a row replaces it.
        ''' </summary>
        Private m_strNoteID As String
        Private m_lngNoteTypeID As Long
        Private m_strTitle As String
        Private m_strNotes As String
        Private m_dtmNoteDate As DateTime
        Private m_strUserID As String

#End Region
#Region "Class Property Declarations"

        Public Property UserID() As String
            Get
                Return m_strUserID
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes an empty string before trimming, so after a set the field never
                ' holds Nothing. Every setter in this class also sets IsDirty so that Update will
                ' save.
                m_strUserID = CType(IIf(Value Is Nothing, "", Value), String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property NoteDate() As DateTime
            Get
                Return m_dtmNoteDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmNoteDate = Value
                IsDirty = True
            End Set
        End Property
        Public Property Notes() As String
            Get
                Return CType(m_strNotes, String)
            End Get
            Set(ByVal Value As String)
                m_strNotes = CType(IIf(Value Is Nothing, "", Value), String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property Title() As String
            Get
                Return CType(m_strTitle, String)
            End Get
            Set(ByVal Value As String)
                m_strTitle = CType(IIf(Value Is Nothing, "", Value), String).Trim
                IsDirty = True
            End Set
        End Property
        ''' <summary>
        ''' Held as Long but narrowed with CInt when saved. A value outside the Int32 range
        ''' therefore makes Update throw an OverflowException, which is rewrapped as a plain
        ''' Exception.
        ''' </summary>
        Public Property NoteTypeID() As Long
            Get
                Return CType(m_lngNoteTypeID, Long)
            End Get
            Set(ByVal Value As Long)
                m_lngNoteTypeID = Value
                IsDirty = True
            End Set
        End Property
        Public ReadOnly Property NoteID() As String
            Get
                Return m_strNoteID
            End Get
        End Property
        Public ReadOnly Property CLID() As String
            Get
                Return m_strCLID
            End Get
        End Property

#End Region
#Region "Class Method Declarations"
        ''' <summary>
        ''' Returns the new note's key instead of a success flag. It hands an empty string to
        ''' CreateNote by reference and returns whatever CreateNote wrote into it, which stays empty
        ''' when the insert returns no row.
        ''' </summary>
        Public Function CreateNote2(ByVal ID As String, ByVal NoteTypeID As Integer, ByVal Title As String, ByVal Notes As String, ByVal NoteDate As DateTime, ByVal UserID As String) As String
            Dim l_strID As String = ""
            Try
                Dim l_strNoteID As String = ""
                Dim l_strRetVal As String = CreateNote(ID, l_strNoteID, NoteTypeID, Title, Notes, NoteDate, UserID)
                l_strID = l_strNoteID
            Catch ex As Exception
                ' Every catch in this class rethrows a plain Exception whose message is the
                ' original's full ToString text. Callers therefore see the inner type and stack
                ' only as text.
                Throw New Exception(ex.ToString)
            End Try
            Return l_strID
        End Function
        ''' <summary>
        ''' Inserts a note through cs4_InsertNotes and reports success when InsertData succeeds. The
        ''' new row's key is copied into NoteID only if the result set has a row, so a success with
        ''' no row leaves NoteID as it was passed in.
        ''' </summary>
        Public Function CreateNote(ByVal ID As String, ByRef NoteID As String, ByVal NoteTypeID As Integer, ByVal Title As String, ByVal Notes As String, ByVal NoteDate As DateTime, ByVal UserID As String) As Boolean
            Dim objDataSet As DataSet = Nothing
            Dim blnRetVal As Boolean = False
            Dim blnReturnStatus As Boolean = False

            Try
                With SQLFunctions
                    ' The count must match the six slots filled below, and the Select fills them
                    ' only for ProviderType.SQL.
                    InitializeIDbDataParamters(6)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@NoteType_ID", SqlDbType.Int, 4, NoteTypeID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Title", SqlDbType.VarChar, 100, Title)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Notes", SqlDbType.Text, 16, Notes)
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@Date", SqlDbType.DateTime, 8, NoteDate)
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@User_ID", SqlDbType.VarChar, 255, UserID)
                    End Select

                    ' UseTransactions picks the overload without Token; otherwise the Token
                    ' overload is used. Every data method in this class makes the same choice.
                    If UseTransactions Then
                        blnRetVal = InsertData(CommandType.StoredProcedure, "cs4_InsertNotes", IDBDataParameter, objDataSet)
                    Else
                        blnRetVal = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertNotes", IDBDataParameter, objDataSet)
                    End If

                    If blnRetVal Then
                        If .HasData(objDataSet, 0) Then
                            ' The key column read back is DocumentPersonal_ID, the same column
                            ' SetPropertyValues maps to NoteID.
                            NoteID = .GetFieldValue(objDataSet, "DocumentPersonal_ID")
                        End If
                        ' Success is set even when no row came back, unlike CreateLogEvents, which
                        ' also requires a row.
                        blnReturnStatus = True
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnReturnStatus

        End Function
        ''' <summary>
        ''' Rewrites an existing note, identified by ID and NoteID, through cs4_UpdateNotes. The
        ''' result is UpdateData's Boolean, and no row is read back.
        ''' </summary>
        Public Function UpdateNote(ByVal ID As String, ByVal NoteID As String, ByVal NoteTypeID As Integer, ByVal Title As String, ByVal Notes As String, ByVal NoteDate As DateTime, ByVal UserID As String) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                With SQLFunctions
                    ' Seven slots: the six insert values plus @Note_ID in position 1.
                    InitializeIDbDataParamters(7)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Note_ID", SqlDbType.VarChar, 255, NoteID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@NoteType_ID", SqlDbType.Int, 4, NoteTypeID)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@Title", SqlDbType.VarChar, 100, Title)
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@Notes", SqlDbType.Text, 16, Notes)
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@Date", SqlDbType.DateTime, 8, NoteDate)
                            IDBDataParameter(6) = SQLFunctions.InitializeParameter("@User_ID", SqlDbType.VarChar, 255, UserID)
                    End Select

                    If UseTransactions Then
                        blnRetVal = UpdateData(CommandType.StoredProcedure, "cs4_UpdateNotes", IDBDataParameter)
                    Else
                        blnRetVal = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateNotes", IDBDataParameter)
                    End If

                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnRetVal

        End Function
        Public Function DeleteNote(ByVal NoteID As String) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@Notes_ID", SqlDbType.VarChar, 255, NoteID)
                    End Select
                End With

                If UseTransactions Then
                    blnRetVal = UpdateData(CommandType.StoredProcedure, "cs4_DeleteNotes", IDBDataParameter)
                Else
                    blnRetVal = UpdateData(Token, CommandType.StoredProcedure, "cs4_DeleteNotes", IDBDataParameter)
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        Public Function GetNotes(ByVal ID As String, Optional ByVal NoteID As String = "0") As DataSet
            Dim objDataSet As DataSet = Nothing

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(2)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@NoteID", SqlDbType.VarChar, 255, NoteID)
                    End Select
                    If UseTransactions Then
                        objDataSet = GetDataSet(CommandType.StoredProcedure, "cs4_GetNotes", IDBDataParameter, "Note")
                    Else
                        objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetNotes", IDBDataParameter, "Note")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Copies one row into the object. The two read-only keys go straight to their fields; the
        ''' rest go through the setters, which trim and turn Nothing into empty strings. Those
        ''' setters set IsDirty, so it is cleared afterwards. ClassMode becomes Edit so the next
        ''' Update calls UpdateNote instead of inserting.
        ''' </summary>
        Friend Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                With SQLFunctions
                    m_strNoteID = .GetFieldValue(objDataRow, "DocumentPersonal_ID")
                    m_strCLID = .GetFieldValue(objDataRow, "CLID")
                    UserID = .GetFieldValue(objDataRow, "User_ID")
                    ' Column names differ from property names: DocType_ID feeds NoteTypeID,
                    ' Description feeds Title, Content feeds Notes and dtCreate feeds NoteDate.
                    NoteTypeID = .GetFieldValue(objDataRow, "DocType_ID")
                    Title = .GetFieldValue(objDataRow, "Description")
                    Notes = .GetFieldValue(objDataRow, "Content")
                    NoteDate = .GetFieldValue(objDataRow, "dtCreate")
                    IsDirty = False
                    ClassMode = Data.ClassMode.Edit

                    blnRetVal = True
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' Loads one note by client and note key. The keys are stored before the query, so with no
        ''' row the object still carries the requested keys. Its other properties keep their earlier
        ''' values, and False is returned.
        ''' </summary>
        Public Function Refresh(ByVal CLID As String, ByVal NoteID As String) As Boolean
            Dim objDataSet As DataSet = Nothing
            Dim blnRetVal As Boolean = False

            Try
                m_strCLID = CLID
                m_strNoteID = NoteID
                objDataSet = GetNotes(CLID, NoteID)
                If SQLFunctions.HasData(objDataSet, 0) Then
                    blnRetVal = SetPropertyValues(objDataSet.Tables(0).Rows(0))
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                objDataSet = Nothing
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' Saves pending changes; nothing is sent and False is returned while IsDirty is False.
        ''' Edit mode rewrites the note. Insert mode creates it and switches to Edit, so a second
        ''' Update rewrites the same row. Any other ClassMode returns False. IsDirty is cleared only
        ''' on success, so a failed save can be retried.
        ''' </summary>
        Public Function Update() As Boolean
            Dim blnRetVal As Boolean = False

            Try

                If IsDirty Then
                    Select Case ClassMode
                        Case Data.ClassMode.Edit
                            blnRetVal = UpdateNote(CLID, NoteID, CInt(NoteTypeID), Title, Notes, NoteDate, UserID)
                        Case Data.ClassMode.Insert
                            ' A new note belongs to the parent's client and takes the key the insert gives.
                            m_strCLID = ParentKey
                            ' m_strNoteID goes by reference, so a returned row's
                            ' DocumentPersonal_ID replaces the constructor's GUID; with no row the
                            ' GUID stays.
                            blnRetVal = CreateNote(CLID, m_strNoteID, CInt(NoteTypeID), Title, Notes, NoteDate, UserID)
                            If blnRetVal Then ClassMode = Data.ClassMode.Edit
                    End Select
                    If blnRetVal Then IsDirty = False
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function


#End Region

#Region "Class New and Dispose Methods"
        ''' <summary>
        ''' ParentKey is passed to the base class, and Update copies the base's ParentKey into CLID
        ''' when a new note is first saved.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
            MyBase.New(Token, LogTrace, ParentKey)
            m_strNoteID = System.Guid.NewGuid.ToString

        End Sub
        ''' <summary>
        ''' The transaction and CLID go to the base class. m_strCLID itself is set only by Refresh,
        ''' SetPropertyValues or an insert.
        ''' </summary>
        Public Sub New(ByVal Transaction As DataTransaction, ByVal CLID As String)
            MyBase.New(Transaction, CLID)
            m_strNoteID = System.Guid.NewGuid.ToString

        End Sub
#End Region
    End Class

End Namespace
