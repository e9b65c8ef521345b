Option Explicit On
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
Imports Spotlight.Security
Imports Spotlight.EventModel
Imports Spotlight.Diagnostics

Namespace Data
''' <summary>
''' Wraps one database connection built from a plain or encrypted token. It keeps the most recent
''' query result in DataSet. Every public method also accepts its own token or an open transaction.
''' Errors from every member are rethrown as a plain System.Exception whose message holds the full
''' text of the original exception, so callers cannot catch by specific exception type.
''' </summary>
Public Class DataHelper

#Region "Declarations"

    ''' <summary>
    ''' This is the key used to decrypt '#' tokens. It must match the key the tokens were encrypted
    ''' with, or every encrypted token fails in the constructor; SecurityServices encrypts with it.
    ''' </summary>
    Friend Const SL_TokenKey As String = "YOUR_TOKEN_KEY"
    '----------------------------------------------------------------------------
    Private m_objEventModel As Spotlight.EventModel.EventModel
    Private m_objIDbConnection As IDbConnection
    Private m_enumProviderType As ProviderType
    Private m_objDataSet As DataSet
    Private m_strEncryptedToken As String
    Private m_strCheckedToken As String
    Private m_blnLogTrace As Boolean

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor to initialize an instance of this class. 
    ''' If an error occurs while calling the constructor, throw the exception.
    ''' </summary>
    ''' <param name="DatabaseToken">Connection string to be used</param>
    ''' <param name="LogTrace">Log success trace</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DatabaseToken As String, ByVal LogTrace As Boolean)

        ' The order matters. m_strCheckedToken must be set before GetProviderType, which reads the
        ' field rather than taking a parameter. m_strEncryptedToken keeps the raw token, because
        ' the login getters decrypt it again on each call.
        Try

            'Initialize the EventModel
            m_objEventModel = EventModelFunctions.InitializeReferenceToEventModel()

            'Set the Default provider type
            m_enumProviderType = ProviderType.None

            'Set Whether to log the success trace entries..
            Me.LogTrace = LogTrace

            'Set the connection string passed from client to a local variable
            m_strEncryptedToken = DatabaseToken

            'Check whether the token needs to be decrypted, or it is already decrypted
            m_strCheckedToken = Me.CheckToken(DatabaseToken)

            'Determine the Provider Type of the Active Database
            m_enumProviderType = Me.GetProviderType

            Me.Connection = Me.GetConnectionObject(m_strCheckedToken)
            If Not (Me.Connection Is Nothing) Then
                m_objDataSet = New DataSet
            Else
                m_objEventModel = Nothing
                ' This is reached when the provider is neither ODBC nor one of the four recognised
                ' OLE DB names, or when the token is blank.
                Throw New Exception("Error in creating Spotlight.DataLayer.DataHelper object." & vbLf & _
                "Please check the connection string")
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

    End Sub

#End Region


#Region "Destructor"

    ''' <summary>
    ''' Destructor to clean up all the resources being used when disposing an object of this class.
    ''' </summary>
    ''' <remarks>
    ''' Note: Let the garbage collector do its job.
    ''' </remarks>
    Protected Overrides Sub Finalize()
        'Remove reference to the object.. so that it can be garbage collected
        m_objEventModel = Nothing
        m_objDataSet = Nothing

        If Not Me.Connection Is Nothing AndAlso Me.Connection.State <> ConnectionState.Closed Then
            Me.Connection.Close()
        End If

    End Sub
#End Region

#Region "Exposed Properties"

    Public ReadOnly Property EventModel() As Spotlight.EventModel.EventModel
        Get
            Return m_objEventModel
        End Get
    End Property

    Public ReadOnly Property DataSet() As DataSet
        Get
            Return m_objDataSet
        End Get
    End Property

    Public Property LogTrace() As Boolean
        Get
            Return m_blnLogTrace
        End Get
        Set(ByVal Value As Boolean)
            m_blnLogTrace = Value
        End Set
    End Property
    Public Property Connection() As IDbConnection
        Get
            Return m_objIDbConnection
        End Get
        Set(ByVal Value As IDbConnection)
            m_objIDbConnection = Value
        End Set
    End Property
    Public ReadOnly Property ProviderType() As ProviderType
        Get
            ' An ODBC connection reports SQL: callers fill their SqlClient parameters only under SQL,
            ' and AssignParamtersToCommand carries them over to the ODBC command.
            If m_enumProviderType = ProviderType.ODBC Then Return ProviderType.SQL
            Return m_enumProviderType
        End Get
    End Property

    Public ReadOnly Property EncryptedToken() As String
        Get
            Return (m_strEncryptedToken)
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' This function will decrypt a passed token string if encrypted or return the same string, if it is already decrypted..
    ''' </summary>
    ''' <param name="DatabaseToken">String to decrypted</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function CheckToken(ByVal DatabaseToken As String) As String

        Try
            ' Only a leading '#' marks a token as encrypted. Any other token is taken as a
            ' connection string unchanged. A Nothing token fails here and is rethrown.
            If DatabaseToken.StartsWith("#") Then
                DatabaseToken = Me.GetPartOfToken(DatabaseToken, 0)
            Else
                Return DatabaseToken
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try


        Return DatabaseToken

    End Function


    ''' <summary>
    ''' This function will split a passed token string at '|' within a string..and return a 
    ''' element designated by the Element Index. If a invalid element is passed as the parameter,
    ''' it will just return an empty string
    ''' </summary>
    ''' <param name="DatabaseToken">String to split from</param>
    ''' <param name="ElementIndex">Integer elemnt of the token </param>
    ''' <returns>Token part based on the ElementIndex passed as parameter</returns>
    ''' <remarks></remarks>
    Private Function GetPartOfToken(ByVal DatabaseToken As String, ByVal ElementIndex As Integer) As String
        Try
            Dim strTempString As String
            Dim arrTemp As String()
            ' Every '#' is removed, not only the leading marker, so the encrypted text itself must
            ' not rely on a '#'. The decrypted text is a '|'-separated list. Element 0 is the
            ' connection string, 1 is the login CLID and 3 is the parent CLID.
            strTempString = DatabaseToken.Replace("#", "")
            strTempString = CryptUtilities.DecryptString(strTempString, SL_TokenKey)
            arrTemp = strTempString.Split("|"c)
            ' This is the same as ElementIndex < arrTemp.Length. For "a|b|c", indexes 0 to 2
            ' return a part and index 3 returns "". A negative index is not caught here and
            ' throws.
            If ElementIndex < (arrTemp.GetUpperBound(0)) + 1 Then
                Return arrTemp(ElementIndex)
            Else
                Return ""
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' This function will retrieve and return the Login CLID from the decrypted Database Connection string passed
    ''' </summary>
    ''' <returns>String CLID</returns>
    ''' <remarks></remarks>
    Friend Function GetLoginCLID() As String
        Try
            ' Reads element 1 of the decrypted token, as passed to the constructor. It returns ""
            ' if the token has fewer than two '|' parts.
            Return Me.GetPartOfToken(Me.EncryptedToken, 1)
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' This function will retrieve and return the Login Parent CLID
    ''' </summary>
    ''' <returns>String Parent Login CLID</returns>
    ''' <remarks></remarks>
    Friend Function GetLoginParentCLID() As String
        Try
            ' Reads element 3, which is the fourth '|' part. Element 2 is not read anywhere in
            ' this class.
            Return Me.GetPartOfToken(Me.EncryptedToken, 3)
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' This function will retrieve and return the login User Name 
    ''' </summary>
    ''' <returns>String Login User Name</returns>
    ''' <remarks>Will only be used for logging</remarks>
    Friend Function GetLoginUserName() As String
        Dim strPart As String
        strPart = Me.GetPartOfToken(Me.EncryptedToken, 0)
        Dim arrEntries As String() = strPart.Split(";"c)
        If arrEntries.Length <> 0 Then
            ' The user name is the ';'-separated entry that starts "user id=" or "uid=" (as
            ' SQLFunctions.BuildConnectionString writes them). The text between its first and
            ' second '=' is returned: for "dsn=d;uid=u;pwd=p;" the result is "u".
            strPart = If(Array.Find(arrEntries, Function(e) e.Trim.ToLower.StartsWith("user id=") OrElse e.Trim.ToLower.StartsWith("uid=")), "")
            If strPart.Trim.Length > 0 Then
                Dim arrNameValue As String() = strPart.Split("="c)
                If arrNameValue.Length <> 0 Then
                    Return arrNameValue(1)
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Else : Return ""
        End If

    End Function

    ''' <summary>
    ''' This method will determine the type of the ADO Data Provider Class to be used to create the Connection Object
    ''' </summary>
    ''' <returns>UtilityFunctions.ProviderType</returns>
    ''' <remarks></remarks>
    Private Function GetProviderType() As ProviderType
        Dim lngIndex As Integer

        Dim strProvider As String
        Dim enumProvider As ProviderType = ProviderType.None
        Try
            'Confirm that the string is not blank
            If m_strCheckedToken.Trim.Length > 0 Then
                'Make an internal copy
                strProvider = m_strCheckedToken
                ' This parsing must stay in step with GetConnectionObject, which repeats it to
                ' choose the connection class. If one changes without the other, the provider type
                ' would no longer describe the connection actually created. The ODBC test strips
                ' spaces and upper-cases first, so "dsn =" and "Driver= {" also match.
                If strProvider.Replace(" ", "").ToUpper.IndexOf("DSN=", 0) >= 0 Or strProvider.Replace(" ", "").ToUpper.IndexOf("DRIVER={", 0) >= 0 Then
                    enumProvider = ProviderType.ODBC
                Else
                    'Search for the index of Provider
                    lngIndex = strProvider.IndexOf("Provider")
                    If lngIndex >= 0 Then
                        'Remember the starting position of Provider
                        Dim lngStart As Integer = lngIndex
                        'Search for the index of '='
                        lngIndex = strProvider.IndexOf("=", lngIndex)
                        If lngIndex >= 0 Then
                            Dim lngEnd As Integer = strProvider.IndexOf(";", lngIndex)
                            ' A value with no ';' after it gives -1 here, so the provider stays
                            ' None.
                            If lngEnd > 0 Then
                                ' "Provider" is matched case-sensitively, and its value is taken
                                ' exactly between the '=' and the next ';'. "Provider=SQLOLEDB.1;"
                                ' gives "SQLOLEDB.1", but "Provider = SQLOLEDB;" gives "
                                ' SQLOLEDB", which matches no case and leaves None.
                                Select Case strProvider.Substring(lngIndex + 1, lngEnd - lngIndex - 1).ToUpper
                                    Case "SQLOLEDB.1", "SQLOLEDB"
                                        enumProvider = ProviderType.SQL
                                    Case "MSDAORA", "MICROSOFT.JET.OLEDB.4.0"
                                        enumProvider = ProviderType.OLEDB
                                End Select
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return enumProvider
    End Function

    ''' <summary>
    ''' Create and return a IDbconnection for the Given DatabaseToken
    ''' </summary>
    ''' <param name="DatabaseToken">Base of connection string</param>
    ''' <returns>IDbConnection</returns>
    ''' <remarks></remarks>
    Private Function GetConnectionObject(ByVal DatabaseToken As String) As IDbConnection
        Dim lngIndex As Integer
        Dim lngTempIndex As Integer
        Dim objConnection As IDbConnection = Nothing
        Dim strConnectionString As String
        Dim strProvider As String
        Try
            If DatabaseToken.Trim.Length > 0 Then
                strConnectionString = DatabaseToken
                If strConnectionString.Replace(" ", "").ToUpper.IndexOf("DSN=", 0) >= 0 Or strConnectionString.Replace(" ", "").ToUpper.IndexOf("DRIVER={", 0) >= 0 Then
                    objConnection = New OdbcConnection(strConnectionString)
                Else
                    'Search for the index of Provider
                    lngIndex = strConnectionString.IndexOf("Provider")
                    If lngIndex >= 0 Then
                        'Remember the starting position of Provider
                        lngTempIndex = lngIndex
                        'Search for the index of '='
                        lngIndex = strConnectionString.IndexOf("=", lngIndex)
                        If lngIndex >= 0 Then
                            Dim lngEnd As Integer = strConnectionString.IndexOf(";", lngIndex)

                            If lngEnd > 0 Then
                                strProvider = strConnectionString.Substring(lngIndex + 1, lngEnd - lngIndex - 1)
                                Select Case strProvider.ToUpper
                                    Case "SQLOLEDB.1", "SQLOLEDB"
                                        ' SqlConnection rejects the OLE DB "Provider" keyword, so
                                        ' the "Provider=...;" segment is cut out, including its
                                        ' ';'. For example, "Provider=SQLOLEDB;Data Source=s;"
                                        ' becomes "Data Source=s;". This means SQLOLEDB tokens are
                                        ' served by SqlClient, not by OLE DB.
                                        strProvider = strConnectionString.Remove(lngTempIndex, lngEnd - lngTempIndex + 1)
                                        objConnection = New SqlConnection(strProvider)
                                    Case "MSDAORA", "MICROSOFT.JET.OLEDB.4.0"
                                        objConnection = New OleDbConnection(strConnectionString)
                                End Select
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return objConnection

    End Function

    ''' <summary>
    ''' This function will return an IDbConnection object
    ''' </summary>
    ''' <param name="DatabaseToken">String</param>
    ''' <returns>IDbConnection</returns>
    ''' <remarks>This function has been factored from the original Spotlight.Database.GetIDbConnection
    ''' Method.. to support both Singleton and Non-Singleton Dataset implementations</remarks>
    Private Function GetIDbConnection(ByVal DatabaseToken As String) As IDbConnection
        Dim strConnectionString As String

        If DatabaseToken.Trim.Length > 0 Then
            strConnectionString = Me.CheckToken(DatabaseToken)
            Return Me.GetConnectionObject(strConnectionString)
        Else
            ' A blank token means "use this object's connection", which every overload without a
            ' token relies on by passing "".
            Return Me.Connection
        End If

    End Function


    ''' <summary>
    ''' Create and return a IDbCommand for the Given DatabaseToken,SQLQuery and Connection object
    ''' </summary>
    ''' <param name="SQLQuery"></param>
    ''' <param name="IDBConnection">A connection object-created by GetDatabase Connection Method</param>
    ''' <param name="Transaction">OPTIONAL-If this is used in a transaction, relevant Transaction object..else NULL</param>
    ''' <returns>IDbCommand</returns>
    ''' <remarks></remarks>
    Private Function GetIDbCommand(ByVal SQLQuery As String, ByVal IDBConnection As IDbConnection, _
    Optional ByVal Transaction As IDbTransaction = Nothing) As IDbCommand
        Try
            ' The command class follows the runtime type of the connection. A transaction from a
            ' different provider than the connection fails the CType with an InvalidCastException.
            ' Any other connection type gives Nothing.
            If TypeOf (IDBConnection) Is OleDbConnection Then
                If Transaction Is Nothing Then
                    Return (New OleDbCommand(SQLQuery, CType(IDBConnection, OleDbConnection)))
                Else
                    Return (New OleDbCommand(SQLQuery, CType(IDBConnection, OleDbConnection), CType(Transaction, OleDbTransaction)))
                End If
            ElseIf TypeOf (IDBConnection) Is SqlConnection Then
                If Transaction Is Nothing Then
                    Return (New SqlCommand(SQLQuery, CType(IDBConnection, SqlConnection)))
                Else
                    Return (New SqlCommand(SQLQuery, CType(IDBConnection, SqlConnection), CType(Transaction, SqlTransaction)))
                End If
            ElseIf TypeOf (IDBConnection) Is OdbcConnection Then
                If Transaction Is Nothing Then
                    Return (New OdbcCommand(SQLQuery, CType(IDBConnection, OdbcConnection)))
                Else
                    Return (New OdbcCommand(SQLQuery, CType(IDBConnection, OdbcConnection), CType(Transaction, OdbcTransaction)))
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Create and return a DbDataAdapter for the Given SQLQuery and Connection object
    ''' </summary>
    ''' <param name="SelectQuery">Either an SQL statement or the name of Stored Procedure</param>
    ''' <param name="IDBConnection">A connection object-created by GetIDbConnection Method</param>
    ''' <returns>DbDataAdapter</returns>
    ''' <remarks>Used by the Select, FillDataset &amp; UpdateDataset Procedure</remarks>
    Private Function GetDbDataAdapter(ByVal SelectQuery As String, ByVal IDBConnection As IDbConnection) As DbDataAdapter
        Try
            If TypeOf (IDBConnection) Is OleDbConnection Then
                ' A blank query gives an adapter with no SelectCommand. Only a non-blank query
                ' gets a command built through GetIDbCommand.
                If SelectQuery.Trim.Length > 0 Then
                    Return (New OleDbDataAdapter(CType(GetIDbCommand(SelectQuery, IDBConnection), OleDbCommand)))
                Else
                    Return (New OleDbDataAdapter)
                End If
            ElseIf TypeOf (IDBConnection) Is SqlConnection Then
                If SelectQuery.Trim.Length > 0 Then
                    Return (New SqlDataAdapter(CType(GetIDbCommand(SelectQuery, IDBConnection), SqlCommand)))
                Else
                    Return (New SqlDataAdapter)
                End If
            ElseIf TypeOf (IDBConnection) Is OdbcConnection Then
                If SelectQuery.Trim.Length > 0 Then
                    Return (New OdbcDataAdapter(CType(GetIDbCommand(SelectQuery, IDBConnection), OdbcCommand)))
                Else
                    Return (New OdbcDataAdapter)
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Create and return a DbDataAdapter object based on an IDbCommand Object
    ''' </summary>
    ''' <param name="IDBCommand">Command created</param>
    ''' <returns>DbDataAdapter</returns>
    ''' <remarks>Used by the Select, FillDataset &amp; UpdateDataset Procedure</remarks>
    Private Function GetDbDataAdapter(ByVal IDBCommand As IDbCommand) As DbDataAdapter
        Try
            If TypeOf (IDBCommand) Is OleDbCommand Then
                Return (New OleDbDataAdapter(CType(IDBCommand, OleDbCommand)))
            ElseIf TypeOf (IDBCommand) Is SqlCommand Then
                Return (New SqlDataAdapter(CType(IDBCommand, SqlCommand)))
            ElseIf TypeOf (IDBCommand) Is OdbcCommand Then
                Return (New OdbcDataAdapter(CType(IDBCommand, OdbcCommand)))
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' This method will assign an array of Id db_Parameters to the IDbCommand object
    ''' </summary>
    ''' <param name="CommandParameters">Optional Array of IDbDataParameters </param>
    ''' <param name="IDBCommand">IDbCommand</param>
    ''' <remarks></remarks>
    Private Sub AssignParamtersToCommand(ByVal CommandParameters() As IDbDataParameter, ByRef IDBCommand As IDbCommand)

        If TypeOf IDBCommand Is OdbcCommand Then
            ' Mono's OdbcCommand sends CommandText as it stands and binds '?' markers by position.
            ' So a procedure goes as {call name(?,...)} with the parameters in array order, T-SQL
            ' "EXEC name args" as {call name(args)}, "IF cond SELECT ... ELSE SELECT ..." as a
            ' compound statement, and each @name of a parameter in text SQL becomes '?' with that
            ' parameter bound in marker order. Each SqlParameter is copied into an ODBC parameter by
            ' name, direction and value (not DbType); SqlTypes nulls go as DBNull.
            Dim objParameters As New List(Of IDbDataParameter)
            Dim strText As String = IDBCommand.CommandText.Trim
            If IDBCommand.CommandType = CommandType.Text Then
                ' T-SQL "SET IDENTITY_INSERT table ON|OFF" is dropped: MariaDB takes a given key in an AUTO_INCREMENT column.
                strText = Regex.Replace(strText, "\bSET\s+IDENTITY_INSERT\s+\S+\s+(ON|OFF)\b", "", RegexOptions.IgnoreCase).Trim
            End If
            Dim objExec As Match = Regex.Match(strText, "^EXEC(UTE)?\s+([\w.]+)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim objIf As Match = Regex.Match(strText, "^IF\s+(.+?)\s+(SELECT\s.+?)\s+ELSE\s+(SELECT\s.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If IDBCommand.CommandType = CommandType.StoredProcedure Then
                If Not CommandParameters Is Nothing Then objParameters.AddRange(CommandParameters)
                strText = "{call " & strText & "(" & String.Join(",", objParameters.Select(Function(p) "?")) & ")}"
            ElseIf objExec.Success Then
                strText = "{call " & objExec.Groups(2).Value & "(" & objExec.Groups(3).Value & ")}"
            ElseIf objIf.Success Then
                strText = "BEGIN NOT ATOMIC IF " & objIf.Groups(1).Value & " THEN " & objIf.Groups(2).Value & "; ELSE " & objIf.Groups(3).Value & "; END IF; END"
            End If
            If IDBCommand.CommandType = CommandType.Text AndAlso Not CommandParameters Is Nothing Then
                strText = Regex.Replace(strText, "@\w+", Function(m)
                    Dim objNamed As IDbDataParameter = Array.Find(CommandParameters, Function(p) Not p Is Nothing AndAlso String.Compare(p.ParameterName, m.Value, True) = 0)
                    If objNamed Is Nothing Then Return m.Value
                    objParameters.Add(objNamed)
                    Return "?"
                End Function)
            End If
            IDBCommand.CommandText = strText
            For Each lcparam As IDbDataParameter In objParameters
                Dim objOdbcParameter As IDbDataParameter = IDBCommand.CreateParameter()
                objOdbcParameter.ParameterName = lcparam.ParameterName
                objOdbcParameter.Direction = lcparam.Direction
                objOdbcParameter.Value = If(TypeOf lcparam.Value Is INullable AndAlso CType(lcparam.Value, INullable).IsNull, DBNull.Value, lcparam.Value)
                ' Text given for a bit or a date is turned into that type, as SqlClient does.
                If TypeOf objOdbcParameter.Value Is String AndAlso (lcparam.DbType = DbType.Boolean OrElse lcparam.DbType = DbType.DateTime) Then
                    objOdbcParameter.Value = Convert.ChangeType(objOdbcParameter.Value, If(lcparam.DbType = DbType.Boolean, GetType(Boolean), GetType(DateTime)))
                End If
                IDBCommand.Parameters.Add(objOdbcParameter)
            Next
        ElseIf Not CommandParameters Is Nothing Then
            For Each lcparam As IDbDataParameter In CommandParameters
                ' The caller's parameter objects are added as they are, not copied. SqlClient and
                ' OleDb refuse a parameter that is already held by another command's collection,
                ' so each call needs fresh parameters.
                IDBCommand.Parameters.Add(lcparam)
            Next
        End If

    End Sub
#End Region


#Region "Command  and TableAdapter Methods"

    ''' <summary>
    ''' This method will execute a Command againest the passed DatabaseToken
    ''' </summary>
    ''' <param name="DatabaseToken">String Database Token</param>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <returns>Number of rows effected</returns>
    ''' <remarks></remarks>
    Public Function ExecuteQuery(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, _
        ByVal CommandParameters() As IDbDataParameter) As Integer
        Dim objIDBConnection As IDbConnection = Nothing
        Dim objIDBCommand As IDbCommand = Nothing
        Dim intRowsEffected As Integer = 0

        Try
            ' Create a connection object
            LoggerFunctions.TraceLog(Me, "Spotlight.DataLayer.DataHelper.ExecuteQuery: " & CommandText)
            ' An empty token returns the shared Connection, so the Finally below closes the shared
            ' connection after each call. A non-empty token builds a new connection that lives
            ' only for this call.
            objIDBConnection = Me.GetIDbConnection(DatabaseToken)
            ' The shared connection may already be open, and opening it again would throw, so it
            ' is opened only when it is not open.
            If objIDBConnection.State <> ConnectionState.Open Then
                objIDBConnection.Open()
            End If

            ' Create and prepare a command object
            objIDBCommand = GetIDbCommand(CommandText, objIDBConnection)
            objIDBCommand.CommandType = QueryType
            Me.AssignParamtersToCommand(CommandParameters, objIDBCommand)

            Try
                ' Execute the command
                intRowsEffected = objIDBCommand.ExecuteNonQuery
            Catch ex As Exception
                Throw New System.Exception(ex.ToString)
            Finally
                ' Disposed here, on this thread: an ODBC statement left to the finalizer is freed on
                ' another thread while its connection may be busy, which breaks the connection.
                objIDBCommand.Dispose()
                objIDBCommand = Nothing
            End Try

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        Finally
            ' Close the connection object
            If objIDBConnection.State <> ConnectionState.Closed Then
                ' The connection is closed even when it was already open before the call, so
                ' callers cannot rely on keeping it open across calls.
                objIDBConnection.Close()
            End If
            objIDBConnection = Nothing
        End Try

        ' For statements that change no rows, ExecuteNonQuery returns -1, not 0.
        Return intRowsEffected
    End Function


    '*************************************************************************************************************************************

    ''' <summary>
    ''' This method will execute a Command againest the DatabaseToken
    ''' </summary>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <returns>Number of rows effected</returns>
    ''' <remarks></remarks>
    Public Function ExecuteQuery(ByVal QueryType As CommandType, ByVal CommandText As String, _
        ByVal CommandParameters() As IDbDataParameter) As Integer

        Dim intRowsEffected As Integer = 0

        Try
            ' Passing "" routes the call to the connection built in the constructor.
            intRowsEffected = Me.ExecuteQuery("", QueryType, CommandText, CommandParameters)
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

        Return intRowsEffected
    End Function

    ''' <summary>
    ''' This method will execute a Command in the given DatabaseToken transaction
    ''' </summary>
    ''' <param name="DatabaseTransaction">Database Transaction Object</param>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <returns>Number of Rows effected</returns>
    ''' <remarks></remarks>
    Public Function ExecuteQuery(ByVal DatabaseTransaction As IDbTransaction, ByVal QueryType As CommandType, _
        ByVal CommandText As String, ByVal CommandParameters() As IDbDataParameter) As Integer

        Dim objIDBCommand As IDbCommand = Nothing
        Dim intRowsEffected As Integer = 0

        Try
            ' Create and prepare a command object
            LoggerFunctions.TraceLog(Me, "Spotlight.DataLayer.DataHelper.ExecuteQuery: " & CommandText)
            ' The command runs on the transaction's own connection. This method neither opens nor
            ' closes that connection; the caller owns the connection and the transaction,
            ' including commit and rollback.
            objIDBCommand = GetIDbCommand(CommandText, DatabaseTransaction.Connection, DatabaseTransaction)
            objIDBCommand.CommandType = QueryType
            Me.AssignParamtersToCommand(CommandParameters, objIDBCommand)

            Try
                ' Execute the command
                intRowsEffected = objIDBCommand.ExecuteNonQuery
            Catch ex As Exception
                Throw New System.Exception(ex.ToString)
            Finally
                objIDBCommand.Dispose()
                objIDBCommand = Nothing
            End Try

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

        Return intRowsEffected
    End Function

#End Region

#Region "DataSet Methods"

    ''' <summary>
    ''' This method will execute a Command againest the passed DatabaseToken
    ''' </summary>
    ''' <param name="DatabaseToken">String Database Token</param>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <param name="TableName">Name to be assigned to the DataTable being returned</param>
    ''' <returns>Boolean indicating the success/failure of function</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, _
                                ByVal CommandParameters() As IDbDataParameter, ByVal TableName As String) As Boolean
        Dim objIDbCommand As IDbCommand = Nothing
        Dim blnSuccess As Boolean = False
        Dim objIDbConnection As IDbConnection
        Dim objDbDataAdapter As DbDataAdapter
        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.DataLayer.DataHelper.GetDataset: " & CommandText)
            objIDbConnection = GetIDbConnection(DatabaseToken)
            If Not (objIDbConnection Is Nothing) Then
                objIDbCommand = GetIDbCommand(CommandText, objIDbConnection)
                objIDbCommand.CommandType = QueryType
                AssignParamtersToCommand(CommandParameters, objIDbCommand)
                objDbDataAdapter = GetDbDataAdapter(objIDbCommand)
                If Not objDbDataAdapter Is Nothing Then
                    ' The old DataSet is cleared before it is replaced. Any reference a caller
                    ' took earlier from the DataSet property is therefore emptied, not left
                    ' holding the previous result.
                    m_objDataSet.Clear()
                    m_objDataSet = Nothing
                    m_objDataSet = New System.Data.DataSet

                    If TableName.Trim.Length > 0 Then
                        ' Fill returns the number of rows added, so a query that succeeds with
                        ' zero rows still returns False. Without a TableName, the table gets the
                        ' adapter's default name, "Table". Fill opens and closes the connection
                        ' itself if it finds it closed.
                        blnSuccess = objDbDataAdapter.Fill(m_objDataSet, TableName) > 0
                    Else
                        blnSuccess = objDbDataAdapter.Fill(m_objDataSet) > 0
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        Finally
            If Not objIDbCommand Is Nothing Then objIDbCommand.Dispose()
            objDbDataAdapter = Nothing
        End Try

        Return blnSuccess
    End Function

    ''' <summary>
    ''' This method will execute the query in a Provided Database Transaction
    ''' </summary>
    ''' <param name="DatabaseTransaction">IDbTransaction</param>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <param name="TableName">Name assigned to the DataTable.</param>
    ''' <returns>Boolean indicating the success/failure of function.</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByVal DatabaseTransaction As IDbTransaction, ByVal QueryType As CommandType, ByVal CommandText As String, _
                               ByVal CommandParameters() As IDbDataParameter, ByVal TableName As String) As Boolean
        Dim objIDbCommand As IDbCommand = Nothing
        Dim blnSuccess As Boolean = False
        Dim objDbDataAdapter As DbDataAdapter
        Try
            LoggerFunctions.TraceLog(Me, "Spotlight.DataLayer.DataHelper.GetDataset: " & CommandText)
            ' This fills through the caller's transaction and its connection. As in the token
            ' overload, the previous DataSet is cleared and replaced.
            If Not (DatabaseTransaction.Connection Is Nothing) Then
                objIDbCommand = GetIDbCommand(CommandText, DatabaseTransaction.Connection, DatabaseTransaction)
                objIDbCommand.CommandType = QueryType
                AssignParamtersToCommand(CommandParameters, objIDbCommand)
                objDbDataAdapter = GetDbDataAdapter(objIDbCommand)
                If Not objDbDataAdapter Is Nothing Then
                    m_objDataSet.Clear()
                    m_objDataSet = Nothing
                    m_objDataSet = New System.Data.DataSet
                    If TableName.Trim.Length > 0 Then
                        blnSuccess = objDbDataAdapter.Fill(m_objDataSet, TableName) > 0
                    Else
                        blnSuccess = objDbDataAdapter.Fill(m_objDataSet) > 0
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        Finally
            If Not objIDbCommand Is Nothing Then objIDbCommand.Dispose()
            objDbDataAdapter = Nothing
        End Try

        Return blnSuccess
    End Function

    ''' <summary>
    ''' This method will execute a Command againest the passed DatabaseToken
    ''' </summary>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <param name="TableName">Name to be assigned to the DataTable being returned</param>
    ''' <returns>Boolean indicating the success/failure of function.</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String, _
                               ByVal CommandParameters() As IDbDataParameter, ByVal TableName As String) As Boolean

        Dim blnSuccess As Boolean = False

        Try
            blnSuccess = Me.GetDataSet("", QueryType, CommandText, CommandParameters, TableName)
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' This method will execute a Command, without parameters, againest the DatabaseToken
    ''' </summary>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <returns>Boolean indicating the success/failure of function.</returns>
    Public Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String) As Boolean
        Return Me.GetDataSet(QueryType, CommandText, Nothing)
    End Function

    ''' <summary>
    ''' This method will execute a Command againest the passed DatabaseToken
    ''' </summary>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <returns>Boolean indicating the success/failure of function.</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String, _
    ByVal CommandParameters() As IDbDataParameter) As Boolean

        Dim blnSuccess As Boolean = False

        Try
            ' This is an empty token and an empty table name, so the result lands in a table named
            ' "Table" in DataSet.
            blnSuccess = Me.GetDataSet("", QueryType, CommandText, CommandParameters, "")
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' This method will execute the query in a Provided Database Transaction
    ''' </summary>
    ''' <param name="DatabaseTransaction">IDbTransaction</param>
    ''' <param name="QueryType">System.Data.CommandType,specifying SQL or StoredProcedure query</param>
    ''' <param name="CommandText">SQL statement or StoredProcedure name</param>
    ''' <param name="CommandParameters">Optional Array of IDataParameters associated with the QueryType</param>
    ''' <returns>Boolean indicating the success/failure of function</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByVal DatabaseTransaction As IDbTransaction, ByVal QueryType As CommandType, ByVal CommandText As String, _
                               ByVal CommandParameters() As IDbDataParameter) As Boolean

        Dim blnSuccess As Boolean = False

        Try
            blnSuccess = Me.GetDataSet(DatabaseTransaction, QueryType, CommandText, CommandParameters, "")
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return blnSuccess
    End Function


    '*************************************************************************************************************************************

    ''' <summary>
    ''' This method will save the data in the dataset object passed to the datasource.
    ''' </summary>
    ''' <param name="DatabaseToken">String. If not provided, the data will be saved to the token passed while creating the current DataHelper object</param>
    ''' <param name="SQLQuery">A valid SQL Query to retrieve the data to be saved.</param>
    ''' <param name="DataSetToSave">The dataset object that will be used to save.</param>
    ''' <param name="SourceTableName">The name of the source table from where data to be saved is retrieved</param>
    ''' <returns>A dataset object containing the modified data</returns>
    ''' <remarks></remarks>
    Public Function SaveDataSet(ByVal DatabaseToken As String, ByVal SQLQuery As String, ByVal DataSetToSave As DataSet, ByVal SourceTableName As String) As DataSet
        Try
            Dim objIDbConnection As IDbConnection
            Dim objDbDataAdapter As DbDataAdapter
            Dim objDbCommandBuilder As DbCommandBuilder

            'Check to see whether a Token was provided
            objIDbConnection = GetIDbConnection(DatabaseToken)

            'Get the valid data adapter object
            objDbDataAdapter = GetDbDataAdapter(SQLQuery, objIDbConnection)
            'Build the update, insert and delete commands from the select
            If TypeOf (objDbDataAdapter) Is OleDbDataAdapter Then
                objDbCommandBuilder = New OleDbCommandBuilder(CType(objDbDataAdapter, OleDbDataAdapter))
            ElseIf TypeOf (objDbDataAdapter) Is SqlDataAdapter Then
                objDbCommandBuilder = New SqlCommandBuilder(CType(objDbDataAdapter, SqlDataAdapter))
            ElseIf TypeOf (objDbDataAdapter) Is OdbcDataAdapter Then
                objDbCommandBuilder = New OdbcCommandBuilder(CType(objDbDataAdapter, OdbcDataAdapter))
            End If

            Try
                'Get the datasource with the changes made ..
                'Open the connection, unless it is open already
                If objIDbConnection.State <> ConnectionState.Open Then
                    objIDbConnection.Open()
                End If

                ' Only rows in the Modified state are checked. A DataSet holding only added or
                ' deleted rows returns at the next branch without calling Update.
                If DataSetToSave.HasChanges(DataRowState.Modified) Then
                    'Get only those rows that have been modified
                    DataSetToSave.GetChanges(DataRowState.Modified)

                    'Save the modified rows to the datasource
                    objDbDataAdapter.Update(DataSetToSave, SourceTableName)
                Else
                    ' The same DataSet instance that was passed in is returned, both here and
                    ' after Update.
                    Return DataSetToSave
                End If
            Catch ex As Exception
                Throw New System.Exception(ex.ToString)
            Finally
                'Close all resource objects
                objDbDataAdapter = Nothing
                objIDbConnection.Close()
            End Try

        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try

        Return DataSetToSave
    End Function

    '*************************************************************************************************************************************

    ''' <summary>
    ''' This method will save the data in the dataset object passed to the datasource. 
    ''' The data will be saved to the token passed while creating the current DataHelper object
    ''' </summary>
    ''' <param name="SQLQuery">A valid SQL Query to retrieve the data to be saved.</param>
    ''' <param name="DataSetToSave">The dataset object that will be used to save.</param>
    ''' <param name="SourceTableName">The name of the source table from where data to be saved is retrieved</param>
    ''' <returns>A dataset object containing the modified data</returns>
    ''' <remarks></remarks>
    Public Function SaveDataSet(ByVal SQLQuery As String, ByVal DataSetToSave As DataSet, ByVal SourceTableName As String) As DataSet
        Try
            ' Passing "" saves through the connection built in the constructor.
            DataSetToSave = Me.SaveDataSet("", SQLQuery, DataSetToSave, SourceTableName)
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        End Try
        Return DataSetToSave
    End Function


#End Region

End Class
End Namespace
