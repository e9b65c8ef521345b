' Keeps one client phone number in memory and moves it to and from the database through stored
' procedures, and also reads and writes phone log entries. Every database method resets the
' IDBDataParameter array through InitializeIDbDataParamters, fills it, runs a stored procedure,
' and wraps any exception in a new Exception carrying the original's full text. Because each call
' rebuilds that one array, calls on the same instance must not overlap. Refresh loads a row
' through GetPhones and SetPropertyValues, which clears IsDirty and sets ClassMode to Edit.
' Property setters then mark the object dirty, and Update picks UpdatePhone or CreatePhone from
' ClassMode.
Imports Spotlight.Data

Namespace ClientServices.Client

#Region "Class Phone"
    <Serializable()> _
     Public Class Phone
        Inherits DataServices

#Region " Class Member Declarations "
        ''' <summary>
        ''' Row key: a new GUID string from either constructor until Refresh or SetPropertyValues
        ''' overwrites it. Only code inside the class writes it, since the ClientPhoneID property
        ''' has no setter.
        ''' </summary>
        Private m_strClientPhoneID As String
        ''' <summary>
        ''' Stored as Long, but CreatePhone and UpdatePhone take an Integer, so Update narrows this
        ''' value when it passes it on.
        ''' </summary>
        Private m_lngPhoneType_ID As Long
        Private m_strPhoneCode As String
        Private m_strPhoneNo As String
        Private m_strExt As String
        Private m_strCountryID As String
#End Region

#Region " Public Properties "
        Public Property CountryID() As String
            Get
                Return m_strCountryID
            End Get
            Set(ByVal Value As String)
                ' IIf evaluates both branches and returns Object, so Trim runs late-bound on the
                ' result. Nothing becomes an empty string, and "  44 " becomes "44".
                m_strCountryID = IIf(Value Is Nothing, "", Value).Trim()
                ' Any assignment marks the object dirty, even one that leaves the value unchanged,
                ' so Update will write it.
                IsDirty = True
            End Set
        End Property

        Public Property [Extension]() As String
            Get
                Return m_strExt
            End Get
            Set(ByVal Value As String)
                ' Same Nothing-to-empty and trimming rule as CountryID.
                m_strExt = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property PhoneNo() As String
            Get
                Return m_strPhoneNo
            End Get
            Set(ByVal Value As String)
                ' Same Nothing-to-empty and trimming rule as CountryID; the 100-character limit is
                ' applied only by the database parameter.
                m_strPhoneNo = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property PhoneCode() As String
            Get
                Return m_strPhoneCode
            End Get
            Set(ByVal Value As String)
                ' Same Nothing-to-empty and trimming rule as CountryID.
                m_strPhoneCode = IIf(Value Is Nothing, "", Value).Trim
                IsDirty = True
            End Set
        End Property

        Public Property PhoneTypeID() As Long
            Get
                Return m_lngPhoneType_ID
            End Get
            Set(ByVal Value As Long)
                ' Not trimmed or checked; any Long is accepted here and only narrowed later by
                ' Update.
                m_lngPhoneType_ID = Value
                IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read-only from outside; set by the constructors, Refresh and SetPropertyValues.
        ''' </summary>
        Public ReadOnly Property ClientPhoneID() As String
            Get
                Return m_strClientPhoneID
            End Get
        End Property
#End Region


#Region " Create Functions "
        Public Function CreatePhone2(ByVal CLID As String, ByVal PhoneType_ID As Integer, ByVal PhoneCode As String, ByVal PhoneNo As String, ByVal Ext As String, Optional ByVal CountryID As String = "") As String
            Dim ClientPhoneID As String = ""
            Try
                Dim val As String = CreatePhone(ClientPhoneID, CLID, PhoneType_ID, PhoneCode, PhoneNo, Ext, CountryID)
                Return ClientPhoneID
            Catch ex As Exception
                ' Callers receive a plain Exception whose message is the original exception's
                ' ToString, so the original type cannot be caught by type.
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
        End Function

        Public Function CreatePhone(ByRef ClientPhoneID As String, ByVal CLID As String, ByVal PhoneType_ID As Integer, ByVal PhoneCode As String, ByVal PhoneNo As String, ByVal Ext As String, Optional ByVal CountryID As String = "") As Boolean
            Dim ds As DataSet = Nothing
            Dim blnRet As Boolean = False
            Dim blnReturn As Boolean = False
            Try
                With SQLFunctions
                    ' Seven slots for the seven values below. Only the SQL provider case fills
                    ' them, so for other provider types the array is passed as
                    ' InitializeIDbDataParamters left it.
                    InitializeIDbDataParamters(7)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@PKID", SqlDbType.VarChar, 255, ClientPhoneID)
                            IDBDataParameter(1) = .InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(2) = .InitializeParameter("@PhoneType_ID", SqlDbType.Int, 4, PhoneType_ID)
                            IDBDataParameter(3) = .InitializeParameter("@szPhoneCode", SqlDbType.VarChar, 30, PhoneCode)
                            IDBDataParameter(4) = .InitializeParameter("@szPhoneNo", SqlDbType.VarChar, 100, PhoneNo)
                            IDBDataParameter(5) = .InitializeParameter("@szExt", SqlDbType.VarChar, 30, Ext)
                            IDBDataParameter(6) = .InitializeParameter("@CountryID", SqlDbType.VarChar, 255, CountryID)
                    End Select
                    ' When UseTransactions is set, the overload without Token runs; otherwise
                    ' Token is passed. Every database method below repeats this choice.
                    If UseTransactions Then
                        blnRet = InsertData(CommandType.StoredProcedure, "cs4_InsertClientPhone", IDBDataParameter, ds)
                    Else
                        blnRet = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertClientPhone", IDBDataParameter, ds)
                    End If

                    If blnRet = True Then
                        ' Guards the field read, so an insert that returns no rows still counts as
                        ' success.
                        If SQLFunctions.HasData(ds) = True Then
                            ClientPhoneID = SQLFunctions.GetFieldValue(ds, "ClientPhone_ID").ToString()
                        End If
                        blnReturn = True
                    End If
                End With 'SQLFunctions
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
            Return blnReturn
        End Function

        Public Function UpdatePhone(ByVal ClientPhoneID As String, ByVal CLID As String, ByVal PhoneType_ID As Integer, ByVal PhoneCode As String, ByVal PhoneNo As String, ByVal Ext As String, Optional ByVal CountryID As String = "") As Boolean
            Dim blnRet As Boolean = False
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(7)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@ClientPhone_ID", SqlDbType.VarChar, 255, ClientPhoneID)
                            IDBDataParameter(1) = .InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(2) = .InitializeParameter("@PhoneType_ID", SqlDbType.Int, 4, PhoneType_ID)
                            IDBDataParameter(3) = .InitializeParameter("@szPhoneCode", SqlDbType.VarChar, 30, PhoneCode)
                            IDBDataParameter(4) = .InitializeParameter("@szPhoneNo", SqlDbType.VarChar, 100, PhoneNo)
                            IDBDataParameter(5) = .InitializeParameter("@szExt", SqlDbType.VarChar, 30, Ext)
                            IDBDataParameter(6) = .InitializeParameter("@CountryID", SqlDbType.VarChar, 255, CountryID)
                    End Select

                    If UseTransactions Then
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_UpdateClientPhone", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateClientPhone", IDBDataParameter)
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller 
            End Try
            Return blnRet
        End Function
#End Region

#Region " Phone Log Functions "
        ''' <summary>
        ''' Runs the delete procedure through UpdateData, so success means whatever UpdateData
        ''' reports for a non-query call.
        ''' </summary>
        Public Function DeletePhone(ByVal ClientPhoneID As String) As Boolean
            Dim blnRet As Boolean = False
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@ClientPhone_ID", SqlDbType.VarChar, 255, ClientPhoneID)
                    End Select
                    If UseTransactions Then
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_DeleteClientPhone", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_DeleteClientPhone", IDBDataParameter)
                    End If
                End With 'SQLFunctions
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
            Return blnRet
        End Function

        Public Function GetPhones(Optional ByVal ClientPhoneID As String = "0") As DataSet
            Dim ds As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(2)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@ID", SqlDbType.VarChar, 255, ParentKey)
                            IDBDataParameter(1) = .InitializeParameter("@ClientPhoneID", SqlDbType.VarChar, 255, ClientPhoneID)
                    End Select
                    If UseTransactions Then
                        ds = GetDataSet(CommandType.StoredProcedure, "cs4_GetPhones", IDBDataParameter, "Phone")
                    Else
                        ds = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetPhones", IDBDataParameter, "Phone")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
            ' Returned as GetDataSet gave it, without a row check; callers such as Refresh test it
            ' with HasData.
            Return ds
        End Function

        'This function returns the additional information if there is any about  Call/Correspondence
        Public Function GetPhoneLog(ByVal ID As String) As DataSet
            ' Takes a single ID and returns cs4_GetPhoneLog's rows in a table named PhoneLog, with
            ' no row check, just like GetPhones.
            Dim ds As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@ID", SqlDbType.VarChar, 255, ID)
                    End Select
                    If UseTransactions Then
                        ds = GetDataSet(CommandType.StoredProcedure, "cs4_GetPhoneLog", IDBDataParameter, "PhoneLog")
                    Else
                        ds = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetPhoneLog", IDBDataParameter, "PhoneLog")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
            Return ds
        End Function

        ''' <summary>
        ''' Every argument is optional. DateTime arguments left out arrive as DateTime.MinValue, and
        ''' LeadStatusID left out arrives as 0.
        ''' </summary>
        Public Function CreatePhoneLog(Optional ByVal CLID As String = "", Optional ByVal ActivityID As String = "", Optional ByVal LogTypeID As Int16 = 0, Optional ByVal UserID As String = "", _
        Optional ByVal dtDate As DateTime = Nothing, Optional ByVal Phone As String = "", Optional ByVal Duration As DateTime = Nothing, Optional ByVal Subject As String = "", Optional ByVal Note As String = "", Optional ByVal Result As String = "", Optional ByVal DataChanged As Boolean = False, Optional ByVal LeadStatusID As Long = 0) As String
            Dim ds As DataSet = Nothing
            Dim blnRet As Boolean = False
            ' CStr(False) is the text "False". A failed insert or an empty result therefore
            ' returns "False" instead of an ID, and callers have to compare against that text.
            Dim PhoneLogID As String = CStr(False)

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(12)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = .InitializeParameter("@CLID", SqlDbType.VarChar, 255, CLID)
                            IDBDataParameter(1) = .InitializeParameter("@ActivityID", SqlDbType.VarChar, 255, ActivityID)
                            ' An Int16 is sent as a one-byte TinyInt, whose range is 0 to 255.
                            IDBDataParameter(2) = .InitializeParameter("@LogTypeID", SqlDbType.TinyInt, 1, LogTypeID)
                            IDBDataParameter(3) = .InitializeParameter("@UserID", SqlDbType.VarChar, 255, UserID)
                            IDBDataParameter(4) = .InitializeParameter("@dtDate", SqlDbType.DateTime, 8, dtDate)
                            IDBDataParameter(5) = .InitializeParameter("@Phone", SqlDbType.VarChar, 100, Phone)
                            ' Duration travels as a DateTime, not as a number of seconds.
                            IDBDataParameter(6) = .InitializeParameter("@Duration", SqlDbType.DateTime, 8, Duration)
                            IDBDataParameter(7) = .InitializeParameter("@Subject", SqlDbType.VarChar, 255, Subject)
                            ' Note goes as the Text type with size 16, so its length is not capped
                            ' here the way the VarChar fields are.
                            IDBDataParameter(8) = .InitializeParameter("@Note", SqlDbType.Text, 16, Note)
                            IDBDataParameter(9) = .InitializeParameter("@Result", SqlDbType.VarChar, 255, Result)
                            IDBDataParameter(10) = .InitializeParameter("@DataChanged", SqlDbType.Bit, 1, DataChanged)
                            IDBDataParameter(11) = .InitializeParameter("@LeadStatus_ID", SqlDbType.Int, 4, LeadStatusID)
                    End Select
                    If UseTransactions Then
                        blnRet = InsertData(CommandType.StoredProcedure, "cs4_InsertClientPhoneLog", IDBDataParameter, ds)
                    Else
                        blnRet = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertClientPhoneLog", IDBDataParameter, ds)
                    End If

                    If blnRet = True Then
                        ' Only a successful insert with at least one returned row replaces the
                        ' "False" default.
                        If SQLFunctions.HasData(ds) = True Then PhoneLogID = SQLFunctions.GetFieldValue(ds, "PhoneLog_ID").ToString()
                    End If
                End With 'SQLFunctions
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return PhoneLogID
        End Function
#End Region

#Region " Overridable Methods "
        ''' <summary>
        ''' Loads one result row into the object. Afterwards it clears IsDirty and sets ClassMode to
        ''' Edit, so a later Update takes the UpdatePhone path.
        ''' </summary>
        Friend Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean
            Dim blnReturn As Boolean = False
            Try
                With SQLFunctions
                    ' Written to the field directly because ClientPhoneID has no setter; the value
                    ' is not trimmed.
                    m_strClientPhoneID = SQLFunctions.GetFieldValue(objDataRow, "ClientPhone_ID").ToString()
                    ' These go through the property setters, so nulls become empty and text is
                    ' trimmed, but each setter also sets IsDirty to True.
                    PhoneTypeID = CLng(SQLFunctions.GetFieldValue(objDataRow, "PhoneType_ID", True))
                    PhoneCode = CStr(SQLFunctions.GetFieldValue(objDataRow, "szPhoneCode"))
                    PhoneNo = CStr(SQLFunctions.GetFieldValue(objDataRow, "szPhoneNo"))
                    [Extension] = CStr(SQLFunctions.GetFieldValue(objDataRow, "szExt"))
                    CountryID = SQLFunctions.GetFieldValue(objDataRow, "Country_ID", True).ToString()
                    ' Must come after every setter above, or the freshly loaded object would look
                    ' modified and Update would write it straight back.
                    IsDirty = False
                    ClassMode = ClassMode.Edit
                    blnReturn = True
                End With 'SQLFunctions
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            End Try
            Return blnReturn
        End Function

        ''' <summary>
        ''' Loads the phone with the given ID. Returns True only when GetPhones returns a row and
        ''' SetPropertyValues succeeds.
        ''' </summary>
        Public Function Refresh(ByVal ClientPhoneID As String) As Boolean
            Dim ds As DataSet = Nothing
            Dim blnReturn As Boolean = False
            Try
                Diagnostics.LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.Phone.Refresh")
                ' Overwritten before the lookup, so if no row is found the object keeps this ID
                ' while its other fields keep their old values.
                m_strClientPhoneID = ClientPhoneID
                ds = GetPhones(Me.ClientPhoneID)
                If SQLFunctions.HasData(ds) = True Then
                    ' Only the first row is used; any further rows are ignored.
                    blnReturn = SetPropertyValues(ds.Tables(0).Rows(0))
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString) 'rethrow to caller
            Finally
                ' Runs on success and on exception, dropping the local DataSet reference.
                ds = Nothing
            End Try
            Return blnReturn
        End Function

        ''' <summary>
        ''' Writes pending changes and returns True only when a write succeeds.
        ''' </summary>
        Public Function Update() As Boolean
            Dim blnRet As Boolean = False
            Try
                ' A clean object returns False without touching the database, so False can mean
                ' either nothing to save or a failed save.
                If IsDirty = True Then
                    Select Case ClassMode
                        Case ClassMode.Edit
                            ' ParentKey is used as CLID, so the phone is stored under the parent
                            ' this instance was built with.
                            If UpdatePhone(ClientPhoneID, ParentKey, PhoneTypeID, PhoneCode, PhoneNo, Extension, CountryID) = True Then
                                IsDirty = False
                                blnRet = True
                            End If
                        ' The generated GUID held in ClientPhoneID is sent as @PKID. After success
                        ' the object switches to Edit, so the next Update takes the UpdatePhone
                        ' path. ClassMode values other than Edit and Insert fall through and
                        ' return False.
                        Case ClassMode.Insert
                            If CreatePhone(ClientPhoneID, ParentKey, PhoneTypeID, PhoneCode, PhoneNo, Extension, CountryID) = True Then
                                IsDirty = False
                                ClassMode = ClassMode.Edit
                                blnRet = True
                            End If
                    End Select
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRet
        End Function
#End Region

#Region " Constructors and Destructors "
        ''' <summary>
        ''' Each new instance gets a fresh GUID as its ClientPhoneID. Refresh or SetPropertyValues
        ''' replaces it when an existing row is loaded.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
            MyBase.New(Token, LogTrace, ParentKey)
            m_strClientPhoneID = Guid.NewGuid.ToString
        End Sub

        ''' <summary>
        ''' Works inside the given DataTransaction, passing CLID to the base constructor, and starts
        ''' with a fresh GUID key just like the other constructor.
        ''' </summary>
        Public Sub New(ByVal Transaction As DataTransaction, ByVal CLID As String)
            MyBase.New(Transaction, CLID)
            m_strClientPhoneID = Guid.NewGuid.ToString
        End Sub
#End Region

    End Class
#End Region

End Namespace
