Imports System.Security
Imports System.Security.Cryptography
Imports Spotlight.Data
Imports Spotlight.Security

Namespace UserProfileManager
''' -----------------------------------------------------------------------------
''' <summary>
''' Class defined to manipulate data, functionality access rights and data access rights
''' </summary>
''' <remarks>
''' This class is used for fine grained functionality access and data access control in Spotlight
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class SecurityComponent
    Inherits Spotlight.Data.DataServices

    Private mvarNameKey As String
    Private bDataChanged As Boolean
    Private mvarComponentID As String
    Private mvarDescription As String
    Private mvarFunction(30) As String
    Private mAction As New SecurityUtilities(False, LogTrace)
    ''' -----------------------------------------------------------------------------
	''' <summary>
	'''    Field that indicates if any value within this class has changed
	''' </summary>
	''' <returns>
	'''   True - any value within this class has changed, else False
	''' </returns>
	''' -----------------------------------------------------------------------------
    Public ReadOnly Property DataChanged() As Boolean
        Get
            Return bDataChanged
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
	''' <summary>
	'''     Property to access the function variables held in an array
	''' </summary>
	''' -----------------------------------------------------------------------------
    Default Public Property ComponentFunction(ByVal pItem As Short) As String
        Set(ByVal Value As String)
            mvarFunction(pItem) = Value.Trim
            bDataChanged = True
        End Set
        Get
            Return mvarFunction(pItem)
        End Get
    End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	'''     Property used to access description
	''' </summary>
	''' <remarks>
    ''' Description is used to describe the component
	''' </remarks>
	''' -----------------------------------------------------------------------------
    Public Property Description() As String
        Set(ByVal Value As String)
            mvarDescription = Value.Trim
            bDataChanged = True
        End Set
        Get
            Return mvarDescription
        End Get
    End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	'''     Property used to access name key
	''' </summary>
	''' <remarks>
    ''' Name Key is used to query the component
	''' </remarks>
	''' -----------------------------------------------------------------------------
    Public Property NameKey() As String
        Set(ByVal Value As String)
            mvarNameKey = Value.Trim
            bDataChanged = True
        End Set
        Get
            Return mvarNameKey
        End Get
    End Property

	''' -----------------------------------------------------------------------------
	''' <summary>
	'''     Property used to access component ID
	''' </summary>
	''' <remarks>
    ''' Component ID is the unique key of a component
	''' </remarks>
	''' -----------------------------------------------------------------------------
    Public Property ComponentID() As String
        Set(ByVal Value As String)
            mvarComponentID = Value.Trim
            bDataChanged = True
        End Set
        Get
            Return mvarComponentID
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Constructor for SecurityComponent
    ''' </summary>
    ''' <param name="Token">
    '''   Token is the security access token.
    ''' </param>
    ''' -----------------------------------------------------------------------------
    Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
        MyBase.New(Token, LogTrace)
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Refresh the state of a component 
    ''' </summary>
    ''' <param name="Token">
    '''   Token is the security access token.
    ''' </param>
    ''' <param name="ComponentID">
    '''   ComponentID is the unique key of a component in the database to query against
    ''' </param>
    ''' <param name="NameKey">
    '''    The name key of a component in the database to query against
    ''' </param>
    '''  <returns>
    '''    True - refreshes the values in the object, else False if the component was not found or
    '''     if the caller could not be authenticated.
    ''' </returns>
    ''' <remarks>
    '''  If ComponentID is passed in, the query will use it. If not, use NameKey.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Refresh(ByVal Token As String, Optional ByVal ComponentID As String = "", Optional ByVal NameKey As String = "") As Boolean
        Dim strSQL As String = ""
        Dim ds As DataSet
        Dim CryptoMan As CryptUtilities
        Dim Action As SecurityUtilities
        Dim bReturn As Boolean = False
        Dim bRet As Boolean = False

        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            Action = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Caller As String = Me.GetLoginUserName()
            If (Action.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            End If
            If Not Action.Initialised("Component.Refresh", Token) Then Exit Function
            InitializeIDbDataParamters(1)
            If ComponentID.Trim.Length > 0 Then
                strSQL = "SELECT * FROM SEC_COMPONENT WHERE ComponentID = @ComponentID"
                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ComponentID", SqlDbType.VarChar, 255, ComponentID)
                End Select
            Else
                If NameKey.Trim.Length > 0 Then
                    strSQL = "SELECT * FROM SEC_COMPONENT WHERE NAMEKEY = @NameKey"
                    Select Case Me.ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NameKey", SqlDbType.VarChar, 255, NameKey)
                    End Select
                End If
            End If
            If strSQL.Trim.Length > 0 Then
                ds = Me.GetDataSet(Token, CommandType.Text, strSQL, IDBDataParameter, "")
            Else
                bReturn = False
            End If
            If SQLFunctions.HasData(ds, 0) Then
                Me.ComponentID = SQLFunctions.GetFieldValue(ds, "ComponentID").ToString
                Me.NameKey = "" & SQLFunctions.GetFieldValue(ds, "NameKey").ToString
                Me.Description = "" & SQLFunctions.GetFieldValue(ds, "Description").ToString
                Dim strFunctions As String = "" & SQLFunctions.GetFieldValue(ds, "Functions").ToString
                If strFunctions.Trim.Length > 0 Then
                    strFunctions = CryptUtilities.HexToString(strFunctions)
                    If CryptoMan Is Nothing Then
                        CryptoMan = New CryptUtilities
                    End If
                    strFunctions = CryptUtilities.RC4EncryptDecrypt(strFunctions, "YOUR_COMPONENT_KEY")
                    Dim strList() As Object = Split(strFunctions, "|")
                    If UBound(strList) > 0 Then
                        For i As Short = 1 To 30
                            Me.ComponentFunction(i) = CStr(strList(i - 1))
                        Next
                    End If
                End If
                bDataChanged = False
                bRet = True
            End If
            Data = Nothing
            bReturn = bRet
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            Action = Nothing
            ds = Nothing
        End Try
        Return bReturn
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Update the state of a component name key, description and functions in the database.
    ''' </summary>
    ''' <param name="Token">
    '''   Token is the security access token.
    ''' </param>
    '''  <returns>
    '''    True - Commit the values to the database, if the caller is authenticated
    '''          else False
    ''' </returns>
    ''' <remarks>
    '''   Called by clients
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Update(ByVal Token As String) As Boolean
        Dim bReturn As Boolean = False
        Dim Action As SecurityUtilities
        Dim ds As DataSet
        Dim bUpdated As Boolean

        Try
            Dim Data As SQLFunctions = Me.SQLFunctions
            Action = New SecurityUtilities(Me.Token, Me.LogTrace)
            Dim Encryption As CryptUtilities = New CryptUtilities
            Dim Caller As String = Me.GetLoginUserName()

            If (Action.PerformSpotlightAuthentication(Token, Caller) = False) Then
                Return False
            Else
                If bDataChanged = False Then
                    bReturn = True
                    Return bReturn
                End If
                If Action.Initialised("Component.Update", Token) = False Then Exit Function
                Dim Knowledge As String = ""
                For i As Integer = 1 To 30
                    Knowledge = Knowledge & Me.ComponentFunction(i) & "|"
                Next
                Knowledge = CryptUtilities.EncryptString(Knowledge, "YOUR_COMPONENT_KEY")
                Dim strSQL As String = "SELECT * FROM SEC_COMPONENT WHERE ComponentID = @ComponentID"
                InitializeIDbDataParamters(1)

                Select Case Me.ProviderType
                    Case Spotlight.Data.ProviderType.SQL
                        IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ComponentID", SqlDbType.VarChar, 255, IIf(Me.ComponentID Is Nothing, "", Me.ComponentID))
                End Select

                ds = Me.GetDataSet(Token, CommandType.Text, strSQL, IDBDataParameter, "")
                If Not ds Is Nothing Then
                    InitializeIDbDataParamters(3)
                    Select Case Me.ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@ComponentID", SqlDbType.VarChar, 255, Me.ComponentID)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Description", SqlDbType.VarChar, 255, Me.Description)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Func", SqlDbType.VarChar, 255, Knowledge)
                    End Select
                    bUpdated = Me.UpdateData(Token, CommandType.StoredProcedure, "upmUpdate", IDBDataParameter)
                Else
                    strSQL = "INSERT INTO SEC_COMPONENT (NameKey, Description, Functions) VALUES  (@NameKey, @Description, @Func)"
                    Me.InitializeIDbDataParamters(3)
                    Select Case Me.ProviderType
                        Case Spotlight.Data.ProviderType.SQL
                            IDBDataParameter(0) = SQLFunctions.InitializeParameter("@NameKey", SqlDbType.VarChar, 255, Me.NameKey)
                            IDBDataParameter(1) = SQLFunctions.InitializeParameter("@Description", SqlDbType.VarChar, 255, Me.Description)
                            IDBDataParameter(2) = SQLFunctions.InitializeParameter("@Func", SqlDbType.VarChar, 255, Knowledge)
                    End Select
                    bUpdated = Me.UpdateData(Token, CommandType.Text, strSQL, IDBDataParameter)
                End If
                bReturn = bUpdated
            End If
            Data = Nothing
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            bUpdated = False
            Action = Nothing
            ds = Nothing
        End Try
        Return bReturn
    End Function
End Class
End Namespace
