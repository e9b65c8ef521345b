Imports System.Data.SqlClient
Imports Spotlight.Data
Imports Spotlight.Diagnostics

Namespace ClientServices.Utilities
    ''' <summary>
    ''' Holds one log event and saves it through the cs4_InsertLogEvents, cs4_UpdateLogEvents and
    ''' cs4_DeleteLogEvent procedures. Refresh loads a row through GetLogEvents and
    ''' SetPropertyValues, the setters mark the object dirty, and Update inserts or updates by
    ''' ClassMode. Each data method fills IDBDataParameter for the SQL provider only and uses the
    ''' Token overload unless UseTransactions is set.
    ''' </summary>
    <Serializable()> Public Class LogEvents
        Inherits DataServices
#Region "   Class Member Declarations"
        ''' <summary>
        ''' Event key. Refresh stores it directly, and a successful insert writes the returned
        ''' LogEvents_ID into it by reference. SetPropertyValues does not set it.
        ''' </summary>
        Private m_strLogEventsID As String
        Private m_strLogEventTypeID As String
        Private m_strUserGroupCLID As String
        Private m_strAppName As String
        Private m_dtmLogEventDate As DateTime
        ''' <summary>
        ''' Declared Double, but the only writer in the class is the Long setter, so it always holds
        ''' a whole number.
        ''' </summary>
        Private m_dblLogEventDayCount As Double

#End Region
#Region "   Class Property Declarations"
        Public Property LogEventsID() As String
            Get
                Return m_strLogEventsID
            End Get
            Set(ByVal Value As String)
                ' Unlike Note's setters, these do not replace Nothing: Trim on a Nothing value
                ' throws NullReferenceException. Each setter sets IsDirty.
                m_strLogEventsID = CType(Value, String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property LogEventTypeID() As String
            Get
                Return m_strLogEventTypeID
            End Get
            Set(ByVal Value As String)
                m_strLogEventTypeID = CType(Value, String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property UserGroupCLID() As String
            Get
                Return m_strUserGroupCLID
            End Get
            Set(ByVal Value As String)
                m_strUserGroupCLID = CType(Value, String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property AppName() As String
            Get
                Return CType(m_strAppName, String)
            End Get
            Set(ByVal Value As String)
                m_strAppName = CType(Value, String).Trim
                IsDirty = True
            End Set
        End Property
        Public Property LogEventDate() As DateTime
            Get
                Return CType(m_dtmLogEventDate, DateTime)
            End Get
            Set(ByVal Value As DateTime)
                m_dtmLogEventDate = Value
                IsDirty = True
            End Set
        End Property
        ''' <summary>
        ''' Exposed as Long although the create and update methods take a Double. Update passes this
        ''' Long, which widens to Double with the same whole value.
        ''' </summary>
        Public Property LogEventDayCount() As Long
            Get
                Return CType(m_dblLogEventDayCount, Long)
            End Get
            Set(ByVal Value As Long)
                m_dblLogEventDayCount = Value
                IsDirty = True
            End Set
        End Property

#End Region
#Region "    Class Method Declarations"
        ''' <summary>
        ''' Returns the new event's key by passing a local string by reference to CreateLogEvents.
        ''' The result is an empty string when the insert yields no row.
        ''' </summary>
        Public Function CreateLogEvents2(ByVal LogEventTypeID As String, ByVal UserGroupCLID As String, ByVal AppName As String, ByVal LogEventDate As DateTime, ByVal LogEventDayCount As Double) As String
            Dim l_strID As String = ""
            Try
                Dim l_strRetVal As String = CreateLogEvents(l_strID, LogEventTypeID, UserGroupCLID, AppName, LogEventDate, LogEventDayCount)
                Return l_strID
            Catch ex As Exception
                ' As elsewhere in these classes, a failure surfaces as a plain Exception carrying
                ' the original's ToString text.
                Throw New Exception(ex.ToString)
            End Try
        End Function
        ''' <summary>
        ''' Inserts through cs4_InsertLogEvents. Success requires both InsertData returning True and
        ''' a result row, whose LogEvents_ID is copied into LogEventsID. An insert that returns no
        ''' row reports False and leaves LogEventsID unchanged.
        ''' </summary>
        Public Function CreateLogEvents(ByRef LogEventsID As String, ByVal LogEventTypeID As String, ByVal UserGroupCLID As String, ByVal AppName As String, ByVal LogEventDate As DateTime, ByVal LogEventDayCount As Double) As Boolean
            Dim objDataSet As DataSet = Nothing
            Dim blnRetVal As Boolean = False
            Dim blnReturnStatus As Boolean = False

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(5)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LogEventTypeID", SqlDbType.VarChar, 255, LogEventTypeID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, UserGroupCLID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@AppName", SqlDbType.VarChar, 100, AppName)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@LogEventDate", SqlDbType.DateTime, 8, LogEventDate)
                            ' Sent as SqlDbType.Decimal with size 9; the Double value is handed to
                            ' InitializeParameter unchanged.
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@LogEventDayCount", SqlDbType.Decimal, 9, LogEventDayCount)
                    End Select

                    ' With UseTransactions the overload without Token is used; every data method
                    ' in this class makes the same choice.
                    If UseTransactions Then
                        blnRetVal = InsertData(CommandType.StoredProcedure, "cs4_InsertLogEvents", IDBDataParameter, objDataSet)
                    Else
                        blnRetVal = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertLogEvents", IDBDataParameter, objDataSet)
                    End If

                    If blnRetVal Then
                        If .HasData(objDataSet, 0) Then
                            LogEventsID = .GetFieldValue(objDataSet, "LogEvents_ID")
                            blnReturnStatus = True
                        End If
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                objDataSet = Nothing
            End Try
            Return blnReturnStatus
        End Function
        ''' <summary>
        ''' Rewrites the event identified by LogEventsID through cs4_UpdateLogEvents. The key is
        ''' passed by reference but not changed here. The result is UpdateData's Boolean.
        ''' </summary>
        Public Function UpdateLogEvents(ByRef LogEventsID As String, ByVal LogEventTypeID As String, ByVal UserGroupCLID As String, ByVal AppName As String, ByVal LogEventDate As DateTime, ByVal LogEventDayCount As Double) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(6)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LogEventsID", SqlDbType.VarChar, 255, LogEventsID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@LogEventTypeID", SqlDbType.VarChar, 255, LogEventTypeID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, UserGroupCLID)
                            IDBDataParameter(3) = SQLFunctions.InitializeParameter("@AppName", SqlDbType.VarChar, 100, AppName)
                            IDBDataParameter(4) = SQLFunctions.InitializeParameter("@LogEventDate", SqlDbType.DateTime, 8, LogEventDate)
                            IDBDataParameter(5) = SQLFunctions.InitializeParameter("@LogEventDayCount", SqlDbType.Decimal, 9, LogEventDayCount)
                    End Select

                    If UseTransactions Then
                        blnRetVal = UpdateData(CommandType.StoredProcedure, "cs4_UpdateLogEvents", IDBDataParameter)
                    Else
                        blnRetVal = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateLogEvents", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' Deletes by key via cs4_DeleteLogEvent, executed with UpdateData, and returns
        ''' UpdateData's Boolean.
        ''' </summary>
        Public Function DeleteLogEvent(ByVal LogEventID As String) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LogEventsID", SqlDbType.VarChar, 255, LogEventID)
                    End Select

                    If UseTransactions Then
                        blnRetVal = UpdateData(CommandType.StoredProcedure, "cs4_DeleteLogEvent", IDBDataParameter)
                    Else
                        blnRetVal = UpdateData(Token, CommandType.StoredProcedure, "cs4_DeleteLogEvent", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' Returns the cs4_GetLogEvents result set, with an empty string given as the table name.
        ''' Refresh uses row 0 of table 0.
        ''' </summary>
        Public Function GetLogEvents(ByVal LogEventsID As String) As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(1)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LogEventsID", SqlDbType.VarChar, 255, LogEventsID)
                    End Select
                    If UseTransactions Then
                        objDataSet = GetDataSet(CommandType.StoredProcedure, "cs4_GetLogEvents", IDBDataParameter, "")
                    Else
                        objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetLogEvents", IDBDataParameter, "")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Queries cs4_GetFilteredLogEvents and always sends all three filters. An omitted
        ''' LogEventDate arrives as DateTime's default value, and omitted IDs arrive as empty
        ''' strings.
        ''' </summary>
        Public Function GetFilteredLogEvents(Optional ByVal LogEventDate As DateTime = Nothing, Optional ByVal LogEventType_ID As String = "", Optional ByVal UserGroup_CLID As String = "") As DataSet
            Dim objDataSet As DataSet = Nothing
            Try
                With SQLFunctions
                    InitializeIDbDataParamters(3)  '   Set this to the # of parameters
                    Select Case ProviderType
                        Case ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LogEventDate", SqlDbType.DateTime, 8, LogEventDate)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@LogEventType_ID", SqlDbType.VarChar, 255, LogEventType_ID)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@UserGroup_CLID", SqlDbType.VarChar, 255, UserGroup_CLID)
                    End Select
                    If UseTransactions Then
                        objDataSet = GetDataSet(CommandType.StoredProcedure, "cs4_GetFilteredLogEvents", IDBDataParameter, "")
                    Else
                        objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetFilteredLogEvents", IDBDataParameter, "")
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function

#End Region
#Region "   Class Refresh and Update Functions"

        ''' <summary>
        ''' Copies one row into the properties through their setters, converting values with
        ''' ToString, CDate or CLng. CLng rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
        ''' The setters set IsDirty, so it is cleared afterwards. ClassMode becomes Edit so the next
        ''' Update rewrites instead of inserting.
        ''' </summary>
        Private Function SetPropertyValues(ByVal objDataRow As DataRow) As Boolean
            Dim blnRetVal As Boolean = False

            Try
                LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.LogEvents.SetProperyValues")

                With SQLFunctions
                    Me.LogEventTypeID = .GetFieldValue(objDataRow, "LogEventType_ID").ToString
                    Me.UserGroupCLID = .GetFieldValue(objDataRow, "UserGroup_CLID").ToString
                    Me.AppName = .GetFieldValue(objDataRow, "AppName").ToString
                    ' CDate and CLng throw on values they cannot convert, and the exception is
                    ' rewrapped below.
                    Me.LogEventDate = CDate(.GetFieldValue(objDataRow, "LogEventDate"))
                    Me.LogEventDayCount = CLng(.GetFieldValue(objDataRow, "LogEventDayCount"))
                    IsDirty = False
                    ClassMode = ClassMode.Edit
                    blnRetVal = True
                End With

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' The key is stored before querying, so with no row it is still set and the other
        ''' properties keep their previous values. False comes back in that case.
        ''' </summary>
        Public Function Refresh(ByVal LogEventsID As String) As Boolean
            Dim blnRetVal As Boolean = False
            Dim objDataSet As DataSet

            Try
                m_strLogEventsID = LogEventsID
                objDataSet = GetLogEvents(LogEventsID)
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
        ''' Saves only when IsDirty. Edit mode calls UpdateLogEvents. Insert mode calls
        ''' CreateLogEvents with m_strLogEventsID by reference so the new key lands on the object,
        ''' then switches to Edit. IsDirty is cleared only on success. Other ClassMode values, a
        ''' clean object or a failed save return False.
        ''' </summary>
        Public Function Update() As Boolean
            Dim blnRetVal As Boolean = False

            Try
                LoggerFunctions.TraceLog(Me, "Spotlight.ClientServices.LoggerFunctions.Update")
                If IsDirty Then
                    Select Case ClassMode
                        Case ClassMode.Edit
                            If UpdateLogEvents(LogEventsID, LogEventTypeID, UserGroupCLID, AppName, LogEventDate, LogEventDayCount) Then
                                blnRetVal = True
                                IsDirty = False
                            End If
                        Case ClassMode.Insert
                            If CreateLogEvents(m_strLogEventsID, LogEventTypeID, UserGroupCLID, AppName, LogEventDate, LogEventDayCount) Then
                                blnRetVal = True
                                IsDirty = False
                                ClassMode = ClassMode.Edit
                            End If
                    End Select
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function

#End Region

#Region "    Class New and Dispose Methods"
        ''' <summary>
        ''' Token and LogTrace go to the base class. The key stays Nothing until Refresh, the
        ''' LogEventsID setter or an insert sets it.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub
        ''' <summary>
        ''' Transaction-bound instance; the DataTransaction is handed to the base class.
        ''' </summary>
        Public Sub New(ByVal Transaction As DataTransaction)
            MyBase.New(Transaction)
        End Sub

#End Region
    End Class

End Namespace
