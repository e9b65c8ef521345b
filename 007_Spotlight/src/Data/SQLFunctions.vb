Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ControlChars
Imports Spotlight.Win32.RegistryFunctions
Imports System.IO
Imports System.Globalization
Imports ADODB

Namespace Data
''' <summary>
''' Shared helpers that turn application values into SQL parameters or SQL literal text, build
''' connection strings from arguments, registry settings and defaults, read single field values from
''' DataSets while replacing DBNull, and run small catalog lookups through DataHelper.
''' </summary>
Public Class SQLFunctions

    ''' <summary>
    ''' Format used for date literals: for a time of 14:05:09 the output ends in "T14:05:09". No
    ''' time zone or fractional seconds are included.
    ''' </summary>
    Public Const ISOSQLDate As String = "yyyy-MM-ddTHH:mm:ss"

    ''' <summary>
    ''' Builds a SqlParameter and maps "no value" markers to a SQL NULL. Lookup parameters and
    ''' ordinary parameters follow different rules, so callers must pass the same IsLookup flag that
    ''' they used when reading the value with ConvertDBNull or GetFieldValue.
    ''' </summary>
    Public Shared Function InitializeParameter(ByVal ParameterName As String, ByVal ParmaterType As System.Data.SqlDbType, ByVal Size As Integer, ByVal ParameterValue As Object, ByVal IsLookup As Boolean) As IDbDataParameter


        Dim objParm As New System.Data.SqlClient.SqlParameter(ParameterName, ParmaterType, Size)
        If Not objParm Is Nothing Then

            'Populate parameter value
            If IsLookup Then

                Select Case ParmaterType
                    Case SqlDbType.VarChar

                        ' Inside this branch IsLookup is always True, so both "-1" and "-2" become
                        ' NULL. For example, a lookup value "-1" is sent as NULL, while "5" is
                        ' sent unchanged.
                        If ParameterValue Is Nothing OrElse _
                        CType(ParameterValue, String) = "-2" OrElse _
                        (IsLookup AndAlso CType(ParameterValue, String) = "-1") OrElse _
                        (IsLookup AndAlso CType(ParameterValue, String) = "-2") Then

                            objParm.Value = System.Data.SqlTypes.SqlString.Null

                        Else

                            objParm.Value = ParameterValue

                        End If

                    Case Else

                        ' Every non-VarChar lookup value must convert to Integer, because the
                        ' CType calls run before the value is assigned. A value that cannot
                        ' convert throws an InvalidCastException. The values -1 and -2 both become
                        ' NULL.
                        If ParameterValue Is Nothing OrElse _
                        CType(ParameterValue, Integer) = -2 OrElse _
                        (IsLookup AndAlso CType(ParameterValue, Integer) = -1) OrElse _
                        (IsLookup AndAlso CType(ParameterValue, Integer) = -2) Then

                            objParm.Value = System.Data.SqlTypes.SqlInt16.Null

                        Else

                            objParm.Value = ParameterValue

                        End If

                End Select


            Else

                Select Case ParmaterType

                    Case SqlDbType.DateTime, SqlDbType.SmallDateTime

                        ' CType of Nothing to DateTime gives the default DateTime, so a Nothing
                        ' value also takes the NULL path below.
                        Dim dtParamValue As DateTime = CType(ParameterValue, DateTime)
                        ' This is the first moment of year 1, the value an unset DateTime holds.
                        ' ConvertDBNull returns that time of day for null date columns.
                        If dtParamValue = DateTime.Parse("0001/01/01 12:00:00 AM") Then

                            objParm.Value = System.Data.SqlTypes.SqlDateTime.Null

                        Else

                            objParm.Value = ParameterValue

                        End If

                    Case SqlDbType.NChar, SqlDbType.NText, SqlDbType.Text, SqlDbType.VarChar

                        If ParameterValue Is Nothing Then

                            objParm.Value = System.Data.SqlTypes.SqlString.Null

                        Else

                            ' Empty and whitespace-only strings are sent as NULL, not as an empty
                            ' string. For example, "   " becomes NULL.
                            If ParameterValue.ToString.Trim.Length = 0 Then

                                objParm.Value = System.Data.SqlTypes.SqlString.Null

                            Else

                                objParm.Value = ParameterValue

                            End If

                        End If

                    Case Else

                        objParm.Value = ParameterValue

                End Select


            End If


            'Return parameter
            Return objParm

        Else

            Return Nothing

        End If


    End Function

    ''' <summary>
    ''' Convenience overload that treats the value as a non-lookup value.
    ''' </summary>
    Public Shared Function InitializeParameter(ByVal ParameterName As String, ByVal ParmaterType As System.Data.SqlDbType, ByVal Size As Integer, ByVal ParameterValue As Object) As IDbDataParameter


        '=======================================================
        'Begin
        '=======================================================
        Return InitializeParameter(ParameterName, ParmaterType, Size, ParameterValue, False)


    End Function

    ''' <summary>
    ''' Returns date text ready to be placed directly in a SQL statement. An unset date becomes
    ''' either the current time or the unquoted word null, depending on DefaultNow. Any other date
    ''' is quoted in ISOSQLDate format.
    ''' </summary>
    Public Shared Function PrepareDateForSP(ByVal DateToPrepare As DateTime, ByVal DefaultNow As Boolean) As String

        '=======================================================
        'Begin
        '=======================================================
        If DateToPrepare = DateTime.Parse("0001/01/01 12:00:00 AM") Then

            If DefaultNow Then

                ' A new DateTimeFormatInfo is culture-independent, so the separators in the
                ' literal do not change with the machine's regional settings.
                Return "'" & DateTime.Now.ToString(ISOSQLDate, New DateTimeFormatInfo) & "'"

            Else

                Return "null"

            End If

        Else

            Return "'" & DateToPrepare.ToString(ISOSQLDate, New DateTimeFormatInfo) & "'"

        End If

    End Function

    ''' <summary>
    ''' In VB the = "" comparison is also True for Nothing, so Nothing returns "null" before any
    ''' method is called on it. The literal text "null" is passed through unquoted as a SQL NULL.
    ''' For example, it's becomes 'it''s'.
    ''' </summary>
    Public Shared Function PrepareStringForSP(ByVal StringToPrepare As String) As String


        If StringToPrepare = "" OrElse StringToPrepare Is Nothing OrElse StringToPrepare = "null" Then

            Return "null"

        Else

            Return "'" & CleanUpSQLParamStr(StringToPrepare) & "'"

        End If


    End Function

    ''' <summary>
    ''' The values "" and "-2" always become null, while "-1" becomes null only for lookups. For
    ''' example, "-1" with IsLookup False returns "-1", and with IsLookup True returns "null". Any
    ''' other text is returned unchanged and unquoted.
    ''' </summary>
    Public Shared Function PrepareNumForSP(ByVal NumberToPrepare As String, ByVal IsLookup As Boolean) As String

        If (NumberToPrepare = "") OrElse _
        (NumberToPrepare = "-2") OrElse _
        (IsLookup AndAlso NumberToPrepare = "-1") OrElse _
        (IsLookup AndAlso NumberToPrepare = "-2") Then

            Return "null"

        Else

            Return NumberToPrepare.ToString

        End If

    End Function

    ''' <summary>
    ''' Converts a Boolean to the 1/0 form used for bit values.
    ''' </summary>
    Public Shared Function PrepareBoolForSP(ByVal BooleanToPrepare As Boolean) As Byte

        If BooleanToPrepare Then

            Return 1

        Else

            Return 0

        End If

    End Function

    ''' <summary>
    ''' Normalizes GUID text from callers into a quoted SQL literal. For example, '{AB12-CD34}'
    ''' (quotes included) becomes 'AB12-CD34'. Only one leading and one trailing single quote are
    ''' removed.
    ''' </summary>
    Public Shared Function PrepareGUIDForSP(ByVal GuidToPrepare As String) As String

        If GuidToPrepare = "" OrElse GuidToPrepare Is Nothing OrElse GuidToPrepare = "null" Then

            Return "null"

        Else

            'remove curly brackets
            Dim strGuid As String = GuidToPrepare.Trim
            strGuid = strGuid.Replace("{", "")
            strGuid = strGuid.Replace("}", "")

            'javascript provides quotes
            If strGuid.StartsWith("'") Then

                strGuid = strGuid.Substring(1)

            End If

            'javascript provides quotes
            If strGuid.EndsWith("'") Then

                strGuid = strGuid.Substring(0, strGuid.Length - 1)

            End If

            Return "'" & CleanUpSQLParamStr(strGuid) & "'"

        End If

    End Function

    ''' <summary>
    ''' Doubling single quotes keeps an embedded quote from ending the surrounding literal early.
    ''' </summary>
    Private Shared Function CleanUpSQLParamStr(ByVal StringToCleanUp As String) As String

        'double quote all single quotes
        Return StringToCleanUp.Replace("'", "''")


    End Function


    ''' <summary>
    ''' Each part comes from the argument if it is non-blank, otherwise from the current user's
    ''' registry key, otherwise from a fixed default. For example, with UserName "u1", a blank
    ''' password and no registry values, the result is Provider=SQLOLEDB.1;Data
    ''' source=&lt;host&gt;;user id=u1;initial catalog=Spotlight_SQL;persist security
    ''' info=False;connect timeout=30.
    ''' </summary>
    Public Shared Function BuildConnectionString(ByVal UserName As String, ByVal Password As String, Optional ByVal Datasource As String = "", Optional ByVal Catalog As String = "", Optional ByVal Provider As String = "", Optional ByVal PersistSecurityInformation As Boolean = False) As String


        '=======================================================
        'Build connection string
        '=======================================================
        Dim strNewString As String = ""

        'Set security key name constant
        Dim strSecurityKeyName As String = "Software\VB and VBA Program Settings\Spotlight\SQL"


        Try


            '=======================================================
            'Begin
            '=======================================================
            If UserName.Trim.Length > 0 Then

                ' UserName and Password must not be Nothing, because .Trim would throw. A password
                ' is added only when a user name is present.
                strNewString = "user id=" & UserName & ";"
                If Password.Trim.Length > 0 Then
                    strNewString = (strNewString & "pwd=" & Password & ";")
                End If
            End If

            'Get Datasource from registry if not passed in
            Dim strDatasource As String

            If (Datasource.Trim.Length = 0) Then

                ' A blank registry value falls back to this machine's DNS host name.
                strDatasource = GetKeyValue(Registry.CurrentUser, strSecurityKeyName, "DataSource", False)
                'We now require a datasource
                If (strDatasource.Trim.Length = 0) Then

                    strDatasource = System.Net.Dns.GetHostName

                End If

            Else

                strDatasource = Datasource

            End If

            'Get Provider from registry if not passed in
            Dim strProvider As String
            If (Provider.Trim.Length = 0) Then

                strProvider = GetKeyValue(Registry.CurrentUser, strSecurityKeyName, "Provider", False)
                If (strProvider.Trim.Length = 0) Then

                    strProvider = "SQLOLEDB.1"

                End If

            Else

                strProvider = Provider

            End If



            ' The credentials built earlier are placed after the provider and data source by
            ' prepending those two parts.
            strNewString = ("Provider=" & strProvider & ";Data source=" & strDatasource & ";" & strNewString)

            'Get Catalog from registry if not passed in
            If (File.Exists(strDatasource) = False) Then
                Dim strInitialCatalog As String
                If (Catalog.Trim.Length = 0) Then

                    strInitialCatalog = GetKeyValue(Registry.CurrentUser, strSecurityKeyName, "InitialCatalog", False)
                    If (strInitialCatalog.Trim.Length = 0) Then

                        strInitialCatalog = "Spotlight_SQL"

                    End If

                Else

                    strInitialCatalog = Catalog

                End If


                strNewString = strNewString & "initial catalog=" & strInitialCatalog & ";"
                If PersistSecurityInformation Then
                    strNewString = (strNewString & "persist security info=True;")
                Else
                    strNewString = (strNewString & "persist security info=False;")
                End If
                strNewString = (strNewString & "connect timeout=30")
            End If


        Catch ex As Exception

            ' Any failure is rethrown as a plain Exception whose message is the full text of the
            ' original, including its stack trace. The original exception type is not kept.
            Throw New Exception(ex.ToString)

        End Try

        'Return built connection string
        Return strNewString


    End Function

    ''' <summary>
    ''' Builds an ODBC-style string, for example dsn=NAME;uid=u1;pwd=p;. When DSNName is blank, it
    ''' reads the same "DataSource" registry value as the other overload, then falls back to the
    ''' host name.
    ''' </summary>
    Public Shared Function BuildConnectionString(ByVal UserName As String, ByVal Password As String, ByVal DSNName As String) As String


        '=======================================================
        'Build connection string
        '=======================================================
        Dim strNewString As String = ""

        'Set security key name constant
        Dim strSecurityKeyName As String = "Software\VB and VBA Program Settings\Spotlight\SQL"


        Try


            '=======================================================
            'Begin
            '=======================================================
            If UserName.Trim.Length > 0 Then

                strNewString = "uid=" & UserName & ";"
                If Password.Trim.Length > 0 Then
                    strNewString = (strNewString & "pwd=" & Password & ";")
                End If
            End If

            'Get DSN from registry if not passed in
            Dim strDSNName As String

            If (DSNName.Trim.Length = 0) Then

                strDSNName = GetKeyValue(Registry.CurrentUser, strSecurityKeyName, "DataSource", False)
                If (strDSNName.Trim.Length = 0) Then

                    strDSNName = System.Net.Dns.GetHostName

                End If

            Else

                strDSNName = DSNName

            End If

            strNewString = "dsn=" & strDSNName & ";" & strNewString


        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        'Return built connection string
        Return strNewString


    End Function

    ''' <summary>
    ''' Replaces DBNull with a placeholder chosen by the column type. DateTime gives the string
    ''' "#12:00:00am#", Boolean gives 0, String gives "", other value types give -1 for lookups and
    ''' 0 otherwise, and reference types give 0. Any non-DBNull value, including Nothing, is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function ConvertDBNull(ByVal DataValue As Object, ByVal SystemType As Type, ByVal IsLookup As Boolean) As Object

        Dim objReturn As Object = Nothing
        Try

            'Get the data value from the field
            If (DataValue Is DBNull.Value) Then


                ' Boolean is tested before the general value-type case, so a null Boolean becomes
                ' 0 even when IsLookup is True.
                If (SystemType.UnderlyingSystemType Is System.Type.GetType("System.DateTime")) Then

                    'use this value to insert so we don't get clear existing data
                    objReturn = "#12:00:00am#"

                ElseIf (SystemType.UnderlyingSystemType Is System.Type.GetType("System.Boolean")) Then

                    objReturn = 0

                ElseIf (SystemType.UnderlyingSystemType Is System.Type.GetType("System.String")) Then

                    objReturn = ""

                ElseIf (SystemType.IsValueType) Then

                    'For a lookup, return negative 1 so when evaluated when storing to DB
                    'value is cast to null.  This is the way the data store expects to be given
                    'null values
                    If IsLookup Then

                        objReturn = -1

                    Else

                        objReturn = 0

                    End If

                Else

                    objReturn = 0

                End If

            Else


                objReturn = DataValue

            End If


        Catch ex As Exception


            Throw New Exception(ex.ToString)

        End Try

        Return objReturn


    End Function

    ''' <summary>
    ''' A Nothing row returns Nothing. A field name the row's table lacks makes the column lookup
    ''' throw, and that error is rethrown wrapped.
    ''' </summary>
    Public Shared Function GetFieldValue(ByVal DataRow As DataRow, ByVal FieldName As String, ByVal IsLookup As Boolean) As Object

        Dim objReturn As Object = Nothing

        Try

            If Not DataRow Is Nothing Then

                objReturn = ConvertDBNull(DataRow.Item(FieldName), _
                                          DataRow.Table.Columns(FieldName).DataType, _
                                          IsLookup)

            End If

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Non-lookup form: null numeric fields become 0, not -1.
    ''' </summary>
    Public Shared Function GetFieldValue(ByVal DataRow As DataRow, ByVal FieldName As String) As Object

        Dim objReturn As Object = Nothing
        Try

            objReturn = GetFieldValue(DataRow, FieldName, False)

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Reads the field from the first row of the first table, as a non-lookup value.
    ''' </summary>
    Public Shared Function GetFieldValue(ByVal DataSet As DataSet, ByVal FieldName As String) As Object


        Dim objReturn As Object = Nothing
        Try

            objReturn = GetFieldValue(DataSet, FieldName, False)

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return objReturn

    End Function


    ''' <summary>
    ''' Only the first row of the first table is read. A DataSet with no tables or no rows returns
    ''' Nothing, while a Nothing DataSet throws.
    ''' </summary>
    Public Shared Function GetFieldValue(ByVal DataSet As DataSet, ByVal FieldName As String, ByVal IsLookup As Boolean) As Object


        Dim objReturn As Object = Nothing
        Dim dtTable As DataTable
        Try
            If (DataSet.Tables.Count > 0) Then
                dtTable = DataSet.Tables(0)
                If (dtTable.Rows.Count > 0) Then
                    objReturn = ConvertDBNull(dtTable.Rows(0).Item(FieldName), _
                    dtTable.Columns(FieldName).DataType, IsLookup)
                End If
            End If


        Catch ex As Exception

            Throw New Exception(ex.ToString())

        Finally

            dtTable = Nothing

        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' A table name with no matching table leaves dtTable as Nothing, so reading its rows throws.
    ''' That error is rethrown wrapped.
    ''' </summary>
    Public Shared Function GetFieldValue(ByVal dataset As DataSet, ByVal TableName As String, ByVal FieldName As String, ByVal IsLookup As Boolean) As Object


        Dim objReturn As Object = Nothing
        Dim dtTable As DataTable
        Try
            If (dataset.Tables.Count > 0) Then
                dtTable = dataset.Tables.Item(TableName)
                If (dtTable.Rows.Count > 0) Then
                    objReturn = ConvertDBNull(dtTable.Rows(0).Item(FieldName), _
                    dtTable.Columns(FieldName).DataType, IsLookup)
                End If
            End If


        Catch ex As Exception

            Throw New Exception(ex.ToString())

        Finally

            dtTable = Nothing

        End Try

        Return objReturn

    End Function

    ''' <summary>
    ''' Returns False for a Nothing DataSet or one with no tables. A TableIndex that is out of range
    ''' throws.
    ''' </summary>
    Public Shared Function HasData(ByVal DataSet As DataSet, Optional ByVal TableIndex As Integer = 0) As Boolean


        Dim blnHasData As Boolean = False
        Try
            If (Not DataSet Is Nothing) AndAlso (DataSet.Tables.Count > 0) Then
                blnHasData = (DataSet.Tables.Item(TableIndex).Rows.Count > 0)
            End If

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return blnHasData


    End Function

    ''' <summary>
    ''' A name that matches no table makes the row count read fail, and that error is rethrown
    ''' wrapped.
    ''' </summary>
    Public Shared Function HasData(ByVal DataSet As DataSet, ByVal TableName As String) As Boolean


        Dim blnHasData As Boolean = False
        Try
            If (Not DataSet Is Nothing) AndAlso (DataSet.Tables.Count > 0) Then
                blnHasData = (DataSet.Tables(TableName).Rows.Count > 0)
            End If

        Catch ex As Exception

            Throw New Exception(ex.ToString)

        End Try

        Return blnHasData


    End Function


    ''' <summary>
    ''' Joins the SQL Server system tables sysobjects and syscolumns by id. It returns True when any
    ''' column with this name exists on an object with this table name. If GetDataSet returns False,
    ''' the result stays False.
    ''' </summary>
    Public Shared Function CheckifFieldExists(ByVal DatabaseToken As String, ByVal LogTrace As Boolean, ByVal TableName As String, ByVal FieldName As String) As Boolean

        Dim bolExists As Boolean = False
        Dim dataHelper As New DataHelper(DatabaseToken, LogTrace)
        Dim strStatement As String

        Try

            strStatement = "select * from syscolumns, sysobjects where sysobjects.id = syscolumns.id and sysobjects.name= '" & Replace(TableName, "'", "''") & "' and syscolumns.name = '" & Replace(FieldName, "'", "''") & "'"

            If (dataHelper.GetDataSet(CommandType.Text, strStatement, Nothing)) Then

                bolExists = HasData(dataHelper.DataSet, 0)


            End If


        Catch ex As Exception

            Throw New Exception(ex.ToString())
        Finally
            dataHelper = Nothing

        End Try

        Return bolExists

    End Function

    ''' <summary>
    ''' Passes both arguments to the stored procedure as quoted literals. It then returns the column
    ''' named FieldType from the first result row, with DBNull mapped as a non-lookup value. A blank
    ''' FieldType is sent as null, and no rows returns Nothing.
    ''' </summary>
    Public Shared Function GetMasterFieldValue(ByVal DatabaseToken As String, ByVal LogTrace As Boolean, ByVal FieldType As String, ByVal RecordType As String) As Object

        Dim objReturn As Object = Nothing

        Dim dataHelper As New DataHelper(DatabaseToken, LogTrace)
        Dim strStatement As String
        Try


            strStatement = "EXEC cs3_GetMasterData " & PrepareStringForSP(FieldType) & "," & PrepareStringForSP(RecordType)

            'Get the parent ID.
            If (dataHelper.GetDataSet(CommandType.Text, strStatement, Nothing)) Then

                'Make sure we get something back
                If (HasData(dataHelper.DataSet, 0)) Then


                    objReturn = GetFieldValue(dataHelper.DataSet, FieldType)


                End If
            End If


        Catch ex As Exception

            Throw New Exception(ex.ToString())

        Finally

            dataHelper = Nothing

        End Try

        Return objReturn

    End Function

	''' <summary>
	''' Runs sp_helplogins with the name as a pattern, then checks only the LoginName in the first
	''' returned row, ignoring case. For providers other than SQL, the single array slot stays
	''' Nothing but is still passed.
	''' </summary>
	Public Shared Function IsSQLLogin(ByVal DatabaseToken As String, ByVal LogTrace As Boolean, ByVal LoginName As String) As Boolean

        Dim dataHelper As New DataHelper(DatabaseToken, LogTrace)
        Dim bolSucceeded As Boolean
        Dim parmArray As IDbDataParameter()
        Dim sdsDataSet As DataSet

		Try

			bolSucceeded = False
			ReDim parmArray(0)

            Select Case dataHelper.ProviderType

				Case ProviderType.SQL

					parmArray(0) = InitializeParameter("@LoginNamePattern", SqlDbType.VarChar, 255, LoginName)

                Case Else

            End Select

            If (dataHelper.GetDataSet(CommandType.StoredProcedure, "sp_helplogins", parmArray)) Then

                sdsDataSet = dataHelper.DataSet
                If (HasData(sdsDataSet, 0)) Then

                    ' A different login that matches the pattern but sorts first would give False.
                    Dim strLoginName As String = GetFieldValue(sdsDataSet, "LoginName").ToString.ToLower
                    bolSucceeded = (strLoginName = LoginName.ToLower)

                End If
            End If


		Catch ex As Exception

			Throw New Exception(ex.ToString())

        Finally

            parmArray = Nothing
            sdsDataSet = Nothing
            dataHelper = Nothing

        End Try

        Return bolSucceeded

    End Function

    ''' <summary>
    ''' Runs a parameterized query against sysusers and compares the lower-cased name with
    ''' LoginName, ignoring case. It returns True only when a matching row comes back.
    ''' </summary>
    Public Shared Function IsDBUser(ByVal DatabaseToken As String, ByVal LogTrace As Boolean, ByVal LoginName As String) As Boolean

        Dim dataHelper As New DataHelper(DatabaseToken, LogTrace)
        Dim bolSucceeded As Boolean
        Dim strSql As String
        Dim parmArray As IDbDataParameter()
        Dim sdsDataSet As DataSet

        Try

            bolSucceeded = False
            strSql = "select lower(name) as DBUser from sysusers where name = @LoginName"

            'Redim parmArray to length of 1
            ReDim parmArray(0)

            'Initialize extension field paramater
            Select Case dataHelper.ProviderType

                Case ProviderType.SQL

                    parmArray(0) = InitializeParameter("@LoginName", SqlDbType.VarChar, 255, LoginName)

                Case Else

            End Select

            If (dataHelper.GetDataSet(CommandType.Text, strSql, parmArray)) Then

                sdsDataSet = dataHelper.DataSet
                If (HasData(sdsDataSet, 0)) Then

                    bolSucceeded = (String.Compare(GetFieldValue(sdsDataSet, "DBUser").ToString.ToLower, LoginName.ToLower) = 0)

                End If
            End If


        Catch ex As Exception

            Throw New Exception(ex.ToString())

        Finally

            parmArray = Nothing
            sdsDataSet = Nothing
            dataHelper = Nothing

        End Try

        Return bolSucceeded

    End Function



End Class
End Namespace
