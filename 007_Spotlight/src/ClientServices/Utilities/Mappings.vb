' Wraps stored procedures that read and write lookup mappings: system IDs, lookup names and local
' and foreign keys. Every method follows the same steps. It sizes the inherited IDBDataParameter
' array and fills it only when ProviderType is SQL. It then passes the array and the inherited
' Token to GetDataSet or UpdateData. Because the parameter array is instance state that each call
' re-initializes, one instance must not build two calls at once. Any failure is rethrown as a
' plain Exception whose message is the original's full text, so callers cannot catch by the
' original exception type.
Namespace ClientServices.Utilities

#Region "Mappings Class"


''' <summary>
''' Token, ProviderType, SQLFunctions, the parameter array, GetDataSet and UpdateData all come from
''' Data.DataServices. The constructor passes its token and trace flag straight to that base.
''' </summary>
<Serializable()> Public Class Mappings
    Inherits Data.DataServices

#Region "GetOlifeMappings"

    ''' <summary>
    ''' Every argument is optional. Defaults (empty strings, False, 0) are sent to
    ''' cs4_GetOlifeMapping as they are, not omitted, so the procedure receives an explicit value
    ''' for each of the eight parameters.
    ''' </summary>
    Public Function GetOlifeMappings(Optional ByVal LookupName As String = "", Optional ByVal AstuteDesc1 As String = "", Optional ByVal AddLookups As Boolean = False, Optional ByVal tc As String = "", Optional ByVal AstuteDesc2 As String = "", Optional ByVal ContribAmount As String = "", Optional ByVal PlanName As String = "", Optional ByVal NoMapp As Integer = 0) As DataSet

        Dim dsValues As DataSet = Nothing

        Try
            With SQLFunctions
                ' The amount goes into a Money parameter, so any non-numeric text becomes "0.00"
                ' first. For example, "abc" or the empty default both become "0.00", while "12.50"
                ' is passed through unchanged.
                If Not IsNumeric(ContribAmount) Then
                    ContribAmount = "0.00"
                End If

                ' The count must match the highest index filled below plus one. Here the slots are
                ' indexes 0 through 7.
                InitializeIDbDataParamters(8)
                ' Only the SQL provider fills the slots. Under any other provider the freshly
                ' initialized array is still handed to GetDataSet as it stands.
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LookupName", SqlDbType.VarChar, 100, LookupName)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@AstuteDesc1", SqlDbType.VarChar, 255, AstuteDesc1)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@AddLookups", SqlDbType.Bit, 1, AddLookups)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@tc", SqlDbType.VarChar, 30, tc)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@AstuteDesc2", SqlDbType.VarChar, 255, AstuteDesc2)
                        IDBDataParameter(5) = SQLFunctions.InitializeParameter("@ContribAmount", SqlDbType.Money, 8, ContribAmount)
                        IDBDataParameter(6) = SQLFunctions.InitializeParameter("@PlanName", SqlDbType.VarChar, 255, PlanName)
                        IDBDataParameter(7) = SQLFunctions.InitializeParameter("@NoMapp", SqlDbType.Int, 4, NoMapp)

                End Select
                ' The returned DataSet names its table "OlifeMapping", which callers can use to
                ' find the rows.
                dsValues = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetOlifeMapping", IDBDataParameter, "OlifeMapping")
            End With
        Catch t As Exception
            ' ToString carries the original type, message and stack trace into the new message.
            ' The original is not attached as an inner exception.
            Throw New Exception(t.ToString)
        End Try

        Return dsValues
    End Function
#End Region
#Region "AddMapping"

    ''' <summary>
    ''' LuSysID is declared ByRef, but this method only reads it. The Short value is sent as an Int
    ''' parameter to cs4_InsertMappingEntry, and the Boolean result is whatever UpdateData returns.
    ''' </summary>
    Public Function AddMappingEntry(ByRef LuSysID As Short, Optional ByVal Lookup As String = "", Optional ByVal LookupKey As String = "", Optional ByVal ForLookup As String = "", Optional ByVal ForLUKey As String = "") As Boolean

        Dim AddMappR As Boolean = False

        Try
            With SQLFunctions
                InitializeIDbDataParamters(5)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LuSysID", SqlDbType.Int, 4, LuSysID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Lookup", SqlDbType.VarChar, 50, Lookup)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@LookupKey", SqlDbType.VarChar, 50, LookupKey)
                        IDBDataParameter(3) = SQLFunctions.InitializeParameter("@ForLookup", SqlDbType.VarChar, 50, ForLookup)
                        IDBDataParameter(4) = SQLFunctions.InitializeParameter("@ForLUKey", SqlDbType.VarChar, 50, ForLUKey)
                End Select
                AddMappR = UpdateData(Token, CommandType.StoredProcedure, "cs4_InsertMappingEntry", IDBDataParameter)
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        End Try

        Return AddMappR
    End Function
#End Region
#Region "Get Foreign Key"
    ''' <summary>
    ''' Looks up the foreign key matching a system ID, local lookup name and local key. It returns
    ''' String.Empty when the procedure returns no data.
    ''' </summary>
    Public Function GetForeignKey(ByVal LuSysID As Integer, ByVal Lookup As String, ByVal LookupKey As String) As String
        Dim ForKey As String = String.Empty
        Dim drItem As DataSet
        Try
            With SQLFunctions
                InitializeIDbDataParamters(3)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LuSysID", SqlDbType.Int, 4, LuSysID)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Lookup", SqlDbType.VarChar, 50, Lookup)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@LookupKey", SqlDbType.VarChar, 50, LookupKey)
                End Select
                drItem = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetForeignKey", IDBDataParameter)
                ' Without this check, GetFieldValue would be asked to read Foreign_LU_Key from an
                ' empty result. Only when data exists is the Foreign_LU_Key field read and
                ' converted to String.
                If SQLFunctions.HasData(drItem) Then
                    ForKey = CType(SQLFunctions.GetFieldValue(drItem, "Foreign_LU_Key"), String)
                End If
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        Finally
            ' Runs on both the normal and the rethrow paths and drops the local reference to the
            ' DataSet. The key string has already been copied out by then.
            drItem = Nothing
        End Try

        Return ForKey
    End Function
#End Region
#Region "GetMappings"

    ''' <summary>
    ''' Returns all mappings for one system ID in a table named "Mappings".
    ''' </summary>
    Public Function GetMappings(ByVal LUSys As Integer) As DataSet

        Dim dsValues As DataSet = Nothing

        Try
            With SQLFunctions
                InitializeIDbDataParamters(1)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LUSys", SqlDbType.Int, 4, LUSys)
                End Select
                dsValues = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetMappings", IDBDataParameter, "Mappings")
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        End Try

        Return dsValues
    End Function
#End Region
#Region "LookupSystem"
    Public Function GetLookupSystem(ByVal SysDesc As String) As Integer
        Dim SysID As Integer = 0
        Dim drItem As DataSet
        Try
            With SQLFunctions
                InitializeIDbDataParamters(1)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LuSysID", SqlDbType.VarChar, 255, SysDesc)
                End Select
                drItem = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetLookupSystem", IDBDataParameter)
                If SQLFunctions.HasData(drItem) Then
                    ' CType converts the field value to Integer. A value that cannot convert
                    ' raises an exception, which the Catch below rethrows.
                    SysID = CType(SQLFunctions.GetFieldValue(drItem, "LUSys_ID"), Integer)
                End If
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        Finally
            drItem = Nothing
        End Try

        Return SysID
    End Function
#End Region
#Region "GetSingleMapping"
    Public Function GetSingleMapping(ByVal LUSys As Integer, ByVal Lookup As String, ByVal FKey As String) As DataSet

        Dim dsValues As DataSet = Nothing

        Try
            With SQLFunctions
                InitializeIDbDataParamters(3)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LUSys", SqlDbType.Int, 4, LUSys)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ForLookup", SqlDbType.VarChar, 50, Lookup)
                        IDBDataParameter(2) = SQLFunctions.InitializeParameter("@ForLUKey", SqlDbType.VarChar, 50, FKey)
                End Select
                dsValues = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetSingleMapping", IDBDataParameter, "SingleMapping")
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        End Try

        Return dsValues
    End Function
#End Region
#Region "GetGroupMapping"
    ''' <summary>
    ''' Sends only the system ID and foreign lookup name with no key. The "GroupMapping" table
    ''' therefore holds every mapping the procedure finds for that foreign lookup, not a single row.
    ''' </summary>
    Public Function GetGroupMapping(ByVal LUSys As Integer, ByVal Lookup As String) As DataSet

        Dim dsValues As DataSet = Nothing

        Try
            With SQLFunctions
                InitializeIDbDataParamters(2)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LuSys", SqlDbType.Int, 4, LUSys)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ForLookup", SqlDbType.VarChar, 50, Lookup)
                End Select
                dsValues = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetGroupMapping", IDBDataParameter, "GroupMapping")
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        End Try

        Return dsValues
    End Function
#End Region
#Region "GetSingleMapping"
    Public Function GetSingleMapByKey(ByVal LUSys As Integer, ByVal FKey As String) As DataSet

        Dim dsValues As DataSet = Nothing

        Try
            With SQLFunctions
                InitializeIDbDataParamters(2)
                Select Case ProviderType
                    Case Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@LuSysID", SqlDbType.Int, 4, LUSys)
                        IDBDataParameter(1) = SQLFunctions.InitializeParameter("@ForLUKey", SqlDbType.VarChar, 50, FKey)
                End Select
                dsValues = GetDataSet(Token, CommandType.StoredProcedure, "cs4_GetSingleMapByKey", IDBDataParameter, "SingleMapByKey")
            End With
        Catch t As Exception
            Throw New Exception(t.ToString)
        End Try

        Return dsValues
    End Function
#End Region


#Region "Construction/Destruction"
    ''' <summary>
    ''' Each instance is bound to one token for its lifetime, because every method above passes the
    ''' inherited Token to the data calls.
    ''' </summary>
    Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
        MyBase.New(Token, LogTrace)
    End Sub

#End Region

End Class
#End Region
End Namespace
