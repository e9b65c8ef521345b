' Provides base classes for data-access objects: an abstract per-record class, a collection class,
' and a transaction wrapper. Each object works in one of two modes, chosen by its constructor and
' stored in UseTransactions. It either runs commands through a shared DataTransaction or through
' its own DataHelper built from a token. DataTransaction opens a connection and begins a
' transaction as soon as it is built, starts a new one when a query finds none, and closes the
' connection on Commit or Rollback. Objects can be written to and read from XML files, and errors
' are rethrown as new Exception objects whose message is the full text of the original.
Imports System.Reflection
Imports System.IO
Imports System.Xml.Serialization
Imports Spotlight.Diagnostics

Namespace Data

	''' <summary>
	''' Abstract base for a single record. The constructor sets the transaction flag and then calls
	''' Initialize, which validates the token and builds whichever data path the query methods will
	''' use.
	''' </summary>
	<XmlRootAttribute("Spotlight Serialization Object")> Public MustInherit Class DataServices
		Inherits System.Object
        Implements IDataTransaction

#Region "Declarations"

		''' <summary>
		''' Own helper for the non-transaction path. It is created in Initialize only when
		''' UseTransactions is False and stays Nothing otherwise.
		''' </summary>
		Private m_objDataHelper As Spotlight.Data.DataHelper
		''' <summary>
		''' Shared transaction, stored only when the object was built with one. The DataTransaction
		''' property hides it in helper mode.
		''' </summary>
		Protected m_objDataTransaction As Spotlight.Data.DataTransaction
		''' <summary>
		''' Must be set before Initialize runs, because Initialize reads it to decide between
		''' storing the transaction and building a helper.
		''' </summary>
		Protected m_blnUseTransactions As Boolean
		Private m_objEventModel As Spotlight.EventModel.EventModel
		''' <summary>
		''' Starts as Insert in Initialize. After that, only derived classes change it.
		''' </summary>
		Private m_enumClassMode As Spotlight.Data.ClassMode

		'Object to hold SQL Fucntions for sanitizing values.
		Public SQLFunctions As Spotlight.Data.SQLFunctions

		Private m_blnIsDirty As Boolean
		Private m_strToken As String
		Private m_blnLogTrace As Boolean
		''' <summary>
		''' Property names that Validate reads by reflection. Each one must name a property on the
		''' runtime type.
		''' </summary>
		Private m_strMandatoryFields() As String
		''' <summary>
		''' Parameter slots allocated by InitializeIDbDataParamters and filled by derived classes.
		''' </summary>
		Private m_objIDbDataParamater() As System.Data.IDbDataParameter

		''' <summary>
		''' Key values generated by InitializePrimaryKeys.
		''' </summary>
		Private m_strPrimaryKey() As String
		Private m_strParentKey As String

#End Region

#Region "Readonly Public Properties"

		''' <summary>
		''' Returns Nothing in helper mode even if the field holds a value, so callers must check
		''' UseTransactions first.
		''' </summary>
		Public ReadOnly Property DataTransaction() As DataTransaction Implements IDataTransaction.DataTransaction
			Get
				If Me.UseTransactions = True Then
					Return m_objDataTransaction
				End If
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property UseTransactions() As Boolean Implements IDataTransaction.UseTransactions
			Get
				Return m_blnUseTransactions
			End Get
		End Property

#End Region

#Region "Constructor/Destructor"

		''' <summary>
		''' Runs no Initialize, so no token check, event model or DataHelper is set up. This is the
		''' path XmlSerializer uses when it creates objects, since it requires a parameterless
		''' constructor.
		''' </summary>
		Public Sub New()

			MyBase.New()

		End Sub

        ''' <summary>
        ''' Token-based constructors select helper mode, so Initialize builds a private DataHelper
        ''' from the token.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
            MyBase.New()

            m_blnUseTransactions = False
            Initialize(Token, Nothing, LogTrace, ParentKey)

        End Sub

		Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New()

            m_blnUseTransactions = False
            Initialize(Token, Nothing, LogTrace, "")

		End Sub

		''' <summary>
		''' Transaction-based constructors take the token and trace flag from the transaction, so
		''' DataTransaction must not be Nothing; its members are read before Initialize runs.
		''' </summary>
		Public Sub New(ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal ParentKey As String)
			MyBase.New()

			m_blnUseTransactions = True
			Initialize(DataTransaction.Token, DataTransaction, DataTransaction.LogTrace, ParentKey)

		End Sub

		Public Sub New(ByVal DataTransaction As Spotlight.Data.DataTransaction)
			MyBase.New()

			m_blnUseTransactions = True
			Initialize(DataTransaction.Token, DataTransaction, DataTransaction.LogTrace, "")

		End Sub

		''' <summary>
		''' Releases the parameter array and drops references to the event model and helper. The
		''' connection held by the helper is not closed here.
		''' </summary>
		Protected Overrides Sub Finalize()
			'Destroy the dynamic Array
			ClearIDbDataParameters()

			m_objEventModel = Nothing
			m_objDataHelper = Nothing
			MyBase.Finalize()

		End Sub

#End Region

#Region "General Public Properties"

		<XmlElement()> Public Property MandatoryFields() As String()
			Get
				Return m_strMandatoryFields
			End Get
			Set(ByVal Value As String())
				m_strMandatoryFields = Value
			End Set
		End Property

		''' <summary>
		''' Protected, so derived classes build their command parameters here before passing them to
		''' the query methods.
		''' </summary>
		<XmlElement()> Protected Property IDBDataParameter() As System.Data.IDbDataParameter()
			Get
				Return m_objIDbDataParamater
			End Get
			Set(ByVal Value As System.Data.IDbDataParameter())
				m_objIDbDataParamater = Value
			End Set
		End Property

		<XmlElement()> Public Property PrimaryKey() As String()
			Get
				Return m_strPrimaryKey
			End Get
			Set(ByVal Value As String())
				m_strPrimaryKey = Value
			End Set
		End Property

		<XmlElement()> Public Property ParentKey() As String
			Get
				Return m_strParentKey
			End Get
			Set(ByVal Value As String)
				m_strParentKey = Value
			End Set
		End Property

		<XmlElement()> Protected Property ClassMode() As ClassMode
			Get
				Return m_enumClassMode
			End Get
			Set(ByVal Value As ClassMode)
				m_enumClassMode = Value
			End Set
		End Property

		<XmlElement()> Public Property LogTrace() As Boolean
			Get
				Return m_blnLogTrace
			End Get
			Set(ByVal Value As Boolean)
				m_blnLogTrace = Value
			End Set
		End Property

		Public ReadOnly Property EventModel() As Spotlight.EventModel.EventModel
			Get
				Return (m_objEventModel)
			End Get
		End Property

		<XmlElement()> Protected Property Token() As String
			Get
				Return m_strToken
			End Get
			Set(ByVal Value As String)
				m_strToken = Value
			End Set
		End Property

		''' <summary>
		''' Builds a throwaway DataHelper from the stored token, with tracing off, on every read.
		''' </summary>
		Public ReadOnly Property ProviderType() As ProviderType
			Get
				Dim objDataHelper As DataHelper

				objDataHelper = New DataHelper(m_strToken, False)
				Try
					Return (objDataHelper.ProviderType)

				Catch ex As Exception
                    Throw New Exception(ex.ToString)
				Finally

					objDataHelper = Nothing
				End Try
			End Get

		End Property

		''' <summary>
		''' Protected Friend so that DataServicesCollection.UpdateItem can read it by default.
		''' </summary>
		Protected Friend Property IsDirty() As Boolean
			Get
				Return (m_blnIsDirty)
			End Get
			Set(ByVal Value As Boolean)
				m_blnIsDirty = Value
			End Set
		End Property

#End Region

#Region "Private Functions"

		''' <summary>
		''' A token passes only if, after trimming, it starts with "#" and contains no ";", "=" or
		''' ":". For example, "#abc" passes, while "#a;b" and "abc" fail. A Nothing token throws on
		''' Trim, and Initialize rewraps that error.
		''' </summary>
		Private Function IsTokenValid(ByVal Token As String) As Boolean

			If ((Token.Trim.StartsWith("#")) AndAlso (Token.Trim.IndexOf(";") = -1) AndAlso (Token.Trim.IndexOf("=") = -1) AndAlso (Token.Trim.IndexOf(":") = -1)) Then
				Return (True)
			Else
				Return (False)
			End If

		End Function

        ''' <summary>
        ''' The order matters here: the token is checked before any state is set, so a bad token
        ''' leaves the object uninitialised. This method depends on m_blnUseTransactions having been
        ''' set by the constructor.
        ''' </summary>
        Private Overloads Sub Initialize(ByVal Token As String, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal LogTrace As Boolean, ByVal ParentKey As String)

            Try

                If Me.IsTokenValid(Token) = False Then

                    Throw New System.Exception("You try to use the class with an incorrect token." & vbLf & _
                                                "Please use Initialize Token on Spotlight.Framework.UserProfileManager.SecurityService." & vbLf & _
                                                "to generate a valid token.")

                End If

                ' Fetches the shared event model reference, which the EventModel property exposes.
                m_objEventModel = Spotlight.EventModel.EventModelFunctions.InitializeReferenceToEventModel

                Me.LogTrace = LogTrace
                Me.IsDirty = False
                Me.Token = Token
                m_enumClassMode = Spotlight.Data.ClassMode.Insert

                'Initialise the IDBDataParameter. 
                Me.IDBDataParameter = Nothing

                Me.ParentKey = ParentKey

                ' In transaction mode the caller's transaction is kept and no helper is created.
                ' Otherwise a private helper is opened from the token with the requested trace
                ' setting.
                If Me.UseTransactions = True Then
                    m_objDataTransaction = DataTransaction
                Else
                    m_objDataHelper = New Spotlight.Data.DataHelper(Me.Token, Me.LogTrace)
                End If

            Catch ex As Exception

                Throw New System.Exception(ex.ToString)
            End Try

        End Sub

#End Region

#Region "Protected Sub's & Functions"


		''' <summary>
		''' Drops only the array reference. Any parameters it held are not disposed here.
		''' </summary>
		Protected Sub ClearIDbDataParameters()
			Try

				If Me.IDBDataParameter Is Nothing = False Then
					Me.IDBDataParameter = Nothing
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Sub

		''' <summary>
		''' Replaces PrimaryKey with NoOfKeys new entries, either fresh GUID strings or the index as
		''' text. For example, NoOfKeys 3 with AsGuid False gives "0","1","2". NoOfKeys 0 gives an
		''' empty array, and a negative value makes ReDim throw.
		''' </summary>
		Protected Sub InitializePrimaryKeys(ByVal NoOfKeys As Integer, ByVal AsGuid As Boolean)
			Dim intCount As Integer

			Try
				If Me.PrimaryKey Is Nothing = False Then
					Me.PrimaryKey = Nothing
				End If

				' ReDim without Preserve, so any previous keys are discarded.
				ReDim Me.PrimaryKey(NoOfKeys - 1)

				For intCount = 0 To (NoOfKeys - 1)
					If AsGuid = True Then
						Me.PrimaryKey(intCount) = System.Guid.NewGuid.ToString
					Else
						Me.PrimaryKey(intCount) = intCount.ToString
					End If

				Next

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try

		End Sub

		''' <summary>
		''' Clears and then allocates NoOfParameters empty slots. For example, 4 gives indices 0 to
		''' 3, all Nothing until a derived class fills them.
		''' </summary>
		Protected Sub InitializeIDbDataParamters(ByVal NoOfParameters As Integer)
			'Ensure that the existing array is cleared before we initialise it. 
			Try
				ClearIDbDataParameters()

				ReDim Me.IDBDataParameter(NoOfParameters - 1)

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Sub

		''' <summary>
		''' The login lookups use the transaction's helper in transaction mode and the private
		''' helper otherwise.
		''' </summary>
		Public Function GetLoginCLID() As String
			Try
				If Me.UseTransactions = True Then
					Return (Me.DataTransaction.DataHelper.GetLoginCLID)
				Else
					Return (m_objDataHelper.GetLoginCLID)
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Function

		Public Function GetLoginParentCLID() As String
			Try
				If Me.UseTransactions = True Then
					Return (Me.DataTransaction.DataHelper.GetLoginParentCLID)
				Else
					Return (m_objDataHelper.GetLoginParentCLID)
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Function

		Public Function GetLoginUserName() As String
			Try
				If Me.UseTransactions = True Then
					Return (Me.DataTransaction.DataHelper.GetLoginUserName)
				Else
					Return (m_objDataHelper.GetLoginUserName)
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Function

		''' <summary>
		''' Always builds a separate DataHelper for DatabaseToken and ignores transaction mode. It
		''' returns the helper's DataSet when the helper reports success and Nothing when it reports
		''' failure.
		''' </summary>
		Protected Function GetDataSet(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, Optional ByVal CommandParameters() As System.Data.IDbDataParameter = Nothing, Optional ByVal TableName As String = "") As DataSet

			Dim objDataHelper As New DataHelper(DatabaseToken, LogTrace)

			Try

				TraceLog(Me, "Spotlight.DataLayer.DataServices.GetDataSet: " & CommandText)
				If objDataHelper.GetDataset(QueryType, CommandText, CommandParameters, TableName) = True Then
					Return (objDataHelper.DataSet)
				Else
					Return (Nothing)
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally
				objDataHelper = Nothing
			End Try

		End Function

		''' <summary>
		''' Follows the object's mode. In transaction mode the result is the DataSet now held by the
		''' shared transaction's helper, which the next command through that transaction replaces.
		''' </summary>
		Protected Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter, ByVal TableName As String) As DataSet
			Try

				TraceLog(Me, "Spotlight.DataLayer.DataServices.GetDataSet: " & CommandText)

				If Me.UseTransactions = True Then
					If Me.DataTransaction.GetDataSet(QueryType, CommandText, CommandParameters, TableName) = True Then
						Return (m_objDataTransaction.DataHelper.DataSet)
					Else
						Return (Nothing)
					End If

				Else
					If m_objDataHelper.GetDataset(QueryType, CommandText, CommandParameters, TableName) = True Then
						Return (m_objDataHelper.DataSet)
					Else
						Return (Nothing)
					End If
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try
		End Function

		''' <summary>
		''' Always uses a new helper for DatabaseToken, outside any shared transaction, and returns
		''' what the helper's SaveDataSet returns.
		''' </summary>
		Protected Function SaveDataSet(ByVal DatabaseToken As String, ByVal SQLQuery As String, ByVal DataSetToSave As DataSet, ByVal SourceTableName As String) As DataSet

			Dim objDataHelper As New DataHelper(DatabaseToken, LogTrace)

			Try

				TraceLog(Me, "Spotlight.DataLayer.DataServices.SaveDataSet: " & SQLQuery)

				Return (objDataHelper.SaveDataSet(SQLQuery, DataSetToSave, SourceTableName))

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally
				objDataHelper = Nothing
			End Try

		End Function

		''' <summary>
		''' The helper built from DatabaseToken is used only in helper mode; in transaction mode the
		''' token is ignored and the shared transaction runs the command. The result is True
		''' whenever the query call succeeded, even if no DataSet came back, in which case DataSet
		''' stays Nothing.
		''' </summary>
		Protected Function InsertData(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter, ByRef DataSet As System.Data.DataSet) As Boolean

			Dim objDataHelper As New DataHelper(DatabaseToken, LogTrace)
			Dim blnResult As Boolean

			Try
				TraceLog(Me, "Spotlight.DataLayer.DataServices.InsertData: " & CommandText)
               
				'Ensure that the value in DataSet is Nothing so that if the call fails, the parent always has a known value to deal with. 
				DataSet = Nothing

				If Me.UseTransactions = True Then

					If Me.DataTransaction.GetDataSet(QueryType, CommandText, CommandParameters) = True Then
						If Not m_objDataTransaction.DataHelper.DataSet Is Nothing Then
							DataSet = m_objDataTransaction.DataHelper.DataSet
						End If

						blnResult = True
					End If
				Else
					If objDataHelper.GetDataset(QueryType, CommandText, CommandParameters) = True Then
						If Not objDataHelper.DataSet Is Nothing Then
							DataSet = objDataHelper.DataSet
                        End If

                        blnResult = True
                    End If
				End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally
				objDataHelper = Nothing
			End Try

            Return (blnResult)
        End Function

		''' <summary>
		''' Same flow as the token overload, except that helper mode uses the object's own helper
		''' instead of a new one.
		''' </summary>
		Protected Function InsertData(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter, ByRef DataSet As System.Data.DataSet) As Boolean

			Dim blnResult As Boolean

			Try
				TraceLog(Me, "Spotlight.DataLayer.DataServices.InsertData: " & CommandText)

				'Ensure that the value in DataSet is Nothing so that if the call fails, the parent always has a known value to deal with. 
				DataSet = Nothing

				If Me.UseTransactions = True Then
					If Me.DataTransaction.GetDataSet(QueryType, CommandText, CommandParameters) = True Then
						If Not m_objDataTransaction.DataHelper.DataSet Is Nothing Then
							DataSet = m_objDataTransaction.DataHelper.DataSet
						End If

						blnResult = True
					End If
				Else
					If m_objDataHelper.GetDataset(QueryType, CommandText, CommandParameters) = True Then
						If Not m_objDataHelper.DataSet Is Nothing Then
							DataSet = m_objDataHelper.DataSet
						End If

						blnResult = True
					End If
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try

			Return (blnResult)
		End Function

		''' <summary>
		''' Returns the XML form of the result, or an empty string when GetDataSet returns Nothing.
		''' </summary>
		Protected Function GetXmlDataSet(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter, ByVal TableName As String) As String
			Dim dstResultSet As DataSet
			Dim strXML As String

			strXML = String.Empty

			Try
				TraceLog(Me, "Spotlight.DataLayer.DataServices.GetXMLFromDataSet: " & CommandText)

				dstResultSet = Me.GetDataSet(DatabaseToken, QueryType, CommandText, CommandParameters, TableName)

				If dstResultSet Is Nothing = False Then
					strXML = dstResultSet.GetXml
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally

				dstResultSet = Nothing
			End Try

			Return (strXML)

		End Function

		''' <summary>
		''' Uses a new helper for DatabaseToken regardless of mode. Any nonzero count from
		''' ExecuteQuery, including a negative one, counts as success, and 0 counts as failure.
		''' </summary>
		Protected Function UpdateData(ByVal DatabaseToken As String, ByVal QueryType As CommandType, ByVal CommandText As String, Optional ByVal CommandParameters() As System.Data.IDbDataParameter = Nothing) As Boolean

			Dim objDataHelper As New DataHelper(DatabaseToken, LogTrace)
			Dim blnResult As Boolean

			Try

				TraceLog(Me, "Spotlight.DataLayer.DataServices.UpdateData: " & CommandText)

                blnResult = (objDataHelper.ExecuteQuery(QueryType, CommandText, CommandParameters) <> 0)

			Catch ex As Exception
				Throw New System.Exception(ex.ToString)
			Finally
				objDataHelper = Nothing
			End Try

			Return (blnResult)

		End Function

		''' <summary>
		''' Mode-based update. The same nonzero rule applies to the count returned by the
		''' transaction or by the private helper.
		''' </summary>
		Protected Function UpdateData(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter) As Boolean

			Dim blnResult As Boolean

			Try

				TraceLog(Me, "Spotlight.DataLayer.DataServices.UpdateData: " & CommandText)

				If Me.UseTransactions = True Then
					blnResult = (m_objDataTransaction.ExecuteQuery(QueryType, CommandText, CommandParameters) <> 0)
				Else
					blnResult = (m_objDataHelper.ExecuteQuery(QueryType, CommandText, CommandParameters) <> 0)
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try

			Return (blnResult)

		End Function

#End Region

#Region "Public Sub's & Functions"

		''' <summary>
		''' The serializer is built for the runtime type, so a derived class's public read/write
		''' members are written as well. The writer is closed in both the try block and the finally
		''' block, so it is released even when serialization throws.
		''' </summary>
		Public Sub Serialize(ByVal Filename As String)

			Dim Writer As TextWriter = Nothing
			Dim Serializer As XmlSerializer

			Try

				Writer = New StreamWriter((Filename))
				Serializer = New XmlSerializer(Me.GetType)

				Serializer.Serialize(Writer, Me)
				Writer.Close()

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally
				If Writer Is Nothing = False Then
					Writer.Close()
				End If
				Writer = Nothing
				Serializer = Nothing
			End Try
		End Sub

		''' <summary>
		''' FileMode.Open requires the file to exist. The caller must cast the returned object to
		''' the type it passed in.
		''' </summary>
		Public Shared Function Deserialize(ByVal FileName As String, ByVal Type As System.Type) As Object
			Dim Stream As FileStream = Nothing
			Dim objResult As Object = Nothing
			Dim Serializer As XmlSerializer

			Try
                Stream = New FileStream(FileName, FileMode.Open)
                Serializer = New XmlSerializer(Type)

                objResult = Serializer.Deserialize(Stream)
                Stream.Close()

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			Finally
				If Stream Is Nothing = False Then
					Stream.Close()
				End If
				Stream = Nothing
				Serializer = Nothing
			End Try

			Return (objResult)
		End Function

		''' <summary>
		''' Loads default values from DefaultValues\Client.xml in the executing assembly's folder
		''' and returns Nothing when that file is absent. On success it overwrites LogTrace by
		''' reflection.
		''' </summary>
		Public Shared Overloads Function Initialize(ByVal ClassType As System.Type, ByVal LogTrace As Boolean) As Object
			Dim objResult As Object = Nothing
			Dim strFilename As String = ""
			Dim PropertyInfo As System.Reflection.PropertyInfo

			Try
				strFilename = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\DefaultValues\Client.xml"

				If File.Exists(strFilename) = True Then
					objResult = Deserialize(strFilename, ClassType)

					If objResult Is Nothing = False Then

						' If ClassType has no public LogTrace property, PropertyInfo is Nothing
						' and SetValue throws; the catch rewraps that error.
						PropertyInfo = ClassType.GetProperty("LogTrace")
						PropertyInfo.SetValue(objResult, LogTrace, Nothing)

					End If
				End If

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try

			Return (objResult)

		End Function

		''' <summary>
		''' Reads each mandatory property by reflection and stops at the first one whose string form
		''' is blank after trimming. For example, with MandatoryFields {"Name"} and Name "  ", the
		''' result is False. A Nothing MandatoryFields, an unknown name or a Nothing value throws,
		''' and the catch rewraps it.
		''' </summary>
		Public Function Validate() As Boolean

			Dim blnResult As Boolean = True
			Dim objPropertyInfo As System.Reflection.PropertyInfo
			Dim objObject As System.Object

			Try

                For Each strPropertyName As String In Me.MandatoryFields
                    objPropertyInfo = Me.GetType().GetProperty(strPropertyName)
                    objObject = objPropertyInfo.GetValue(Me, Nothing)

					'objObject should be a string, or a type that can convert to a string. 
					If objObject.ToString.Trim.Length = 0 Then
						blnResult = False
						Exit For
					End If

				Next

			Catch ex As Exception
                Throw New Exception(ex.ToString)
			End Try

			Return (blnResult)
		End Function

#End Region

	End Class

	''' <summary>
	''' Collection base whose items are DataServices objects. Derived classes supply GetDataSet,
	''' PopulateItemProperties and UpdateItem. Unlike DataServices, it does not check the token and
	''' does not build a DataHelper.
	''' </summary>
	<XmlRootAttribute("Spotlight Serialization Object")> Public Class DataServicesCollection
		Inherits CollectionBase
        Implements IDataTransaction

        Public SQLFunctions As SQLFunctions
        Protected m_objDataTransaction As DataTransaction
        Protected m_blnUseTransactions As Boolean

#Region "Private Variables"

		Private m_strParentKey As String
		Private m_blnIsDirty As Boolean
		Private m_strToken As String
		Private m_blnLogTrace As Boolean

#End Region

#Region "Public Properties"

		<XmlElement()> Public Property ParentKey() As String
			Get
				Return m_strParentKey
			End Get
			Set(ByVal Value As String)
				m_strParentKey = Value
			End Set
		End Property

		<XmlElement()> Public Property LogTrace() As Boolean
			Get
				Return m_blnLogTrace
			End Get
			Set(ByVal Value As Boolean)
				m_blnLogTrace = Value
			End Set
		End Property

#End Region

#Region "Protected Properties"

		Protected Property IsDirty() As Boolean
			Get
				Return (m_blnIsDirty)
			End Get
			Set(ByVal Value As Boolean)
				m_blnIsDirty = Value
			End Set
		End Property

		Protected Property Token() As String
			Get
				Return m_strToken
			End Get
			Set(ByVal Value As String)
				m_strToken = Value
			End Set
		End Property

#End Region

		Public ReadOnly Property DataTransaction() As DataTransaction Implements IDataTransaction.DataTransaction
			Get
				If Me.UseTransactions = True Then
					Return m_objDataTransaction
				End If
				Return Nothing
			End Get
		End Property

        Public ReadOnly Property UseTransactions() As Boolean Implements IDataTransaction.UseTransactions
            Get
                Return m_blnUseTransactions
            End Get
        End Property


        ''' <summary>
        ''' Default just reports the item's dirty flag, so a clean item stops Update's loop.
        ''' </summary>
        Public Overridable Function UpdateItem(ByVal Item As DataServices) As Boolean
            'This is implented by the Item Collection Class. 

            Return (Item.IsDirty)

        End Function

        ''' <summary>
        ''' Calls UpdateItem on each item in list order and stops at the first False. An empty list
        ''' returns False, because blnResult is never set.
        ''' </summary>
        Public Overridable Function Update() As Boolean
            Dim blnResult As Boolean
            Dim objDataServices As Spotlight.Data.DataServices
            Dim intCount As Integer

            Try
                For intCount = 0 To Me.List.Count - 1
                    objDataServices = CType(Me.List.Item(intCount), DataServices)
                    blnResult = Me.UpdateItem(objDataServices)
                    If blnResult = False Then
                        Exit For
                    End If

                Next

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return (blnResult)
        End Function

        ''' <summary>
        ''' The default returns no data, so Refresh adds nothing unless a derived class overrides
        ''' this.
        ''' </summary>
        Public Overridable Function GetDataSet() As DataSet
            'Implemented by the items collection class.
            Return (Nothing)
        End Function

        ''' <summary>
        ''' The default fails every row, so Refresh stops at the first row unless a derived class
        ''' overrides this.
        ''' </summary>
        Public Overridable Function PopulateItemProperties(ByRef Item As Object, _
            ByVal DataRow As DataRow) As Boolean

            'Implemented by the items collection class. 
            Item = Nothing

            Return (False)
        End Function

		''' <summary>
		''' Adds one item per row of table 0 and stops at the first row that fails to populate. The
		''' list is not cleared first, so a second call appends again. The override must assign a
		''' new object to Item on each call, since the same variable is passed each time and
		''' whatever it holds is added.
		''' </summary>
		Public Overridable Function Refresh() As Boolean
			Dim dstResultSet As DataSet
			Dim dtr As DataRow
            Dim blnResult As Boolean
            Dim objItem As Object = Nothing


			Try

                dstResultSet = GetDataSet()

                ' The HasData check guards the Tables(0) access. When there is no data, the result
                ' stays False.
                If Spotlight.Data.SQLFunctions.HasData(dstResultSet, 0) = True Then

                    For Each dtr In dstResultSet.Tables(0).Rows


                        blnResult = PopulateItemProperties(objItem, dtr)

                        'This is in the data services class. 
                        If blnResult = True Then
                            Me.List.Add(objItem)
                        Else
                            Exit For
                        End If

                    Next

                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return (blnResult)
        End Function

        ''' <summary>
        ''' Helper-mode constructor; only the token and flags are stored.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
            MyBase.New()

            m_blnUseTransactions = False
            Initialize(Token, Nothing, LogTrace, ParentKey)

        End Sub

		''' <summary>
		''' Transaction-mode constructor. The token and trace flag are taken from the transaction,
		''' so it must not be Nothing.
		''' </summary>
		Public Sub New(ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal ParentKey As String)
			MyBase.New()

			m_blnUseTransactions = True
			Initialize(DataTransaction.Token, DataTransaction, DataTransaction.LogTrace, ParentKey)

		End Sub

		''' <summary>
		''' Stores state only. Even in helper mode no helper is created here.
		''' </summary>
		Private Overloads Sub Initialize(ByVal Token As String, ByVal DataTransaction As DataTransaction, ByVal LogTrace As Boolean, ByVal ParentKey As String)

			Me.LogTrace = LogTrace
			Me.Token = ((Token))
			Me.IsDirty = False

			Me.ParentKey = ParentKey

			If Me.UseTransactions = True Then
				m_objDataTransaction = DataTransaction
			End If

		End Sub


	End Class

    ''' <summary>
    ''' Wraps one DataHelper whose connection holds an open transaction. DataServices objects built
    ''' with this instance read DataHelper and DataSet after each call.
    ''' </summary>
    <XmlRootAttribute("Spotlight Serialization Object")> Public Class DataTransaction
        Private m_objDataSet As System.Data.DataSet
        Private m_objDataHelper As Spotlight.Data.DataHelper
        Private m_strToken As String
        Private m_blnLogTrace As Boolean
        ''' <summary>
        ''' Cleared by DestroyDataTransaction. The query methods treat Nothing as the signal to
        ''' start a fresh connection and transaction.
        ''' </summary>
        Private m_objTransaction As System.Data.IDbTransaction

#Region "Public Properties"

        <XmlElement()> Public Property DataSet() As System.Data.DataSet
            Get
                Return m_objDataSet
            End Get
            Set(ByVal Value As System.Data.DataSet)
                m_objDataSet = Value
            End Set
        End Property

        <XmlElement()> Friend Property Transaction() As System.Data.IDbTransaction
            Get
                Return m_objTransaction
            End Get
            Set(ByVal Value As System.Data.IDbTransaction)
                m_objTransaction = Value
            End Set
        End Property

        <XmlElement()> Friend ReadOnly Property DataHelper() As DataHelper
            Get
                Return m_objDataHelper
            End Get
        End Property

        <XmlElement()> Public Property Token() As String
            Get
                Return m_strToken
            End Get
            Set(ByVal Value As String)
                m_strToken = Value
            End Set
        End Property

        <XmlElement()> Public Property LogTrace() As Boolean
            Get
                Return m_blnLogTrace
            End Get
            Set(ByVal Value As Boolean)
                m_blnLogTrace = Value
            End Set
        End Property

#End Region

#Region "Constructor/Destructor"

        ''' <summary>
        ''' Opens the connection and begins the transaction immediately, so construction fails if
        ''' the token cannot connect.
        ''' </summary>
        Public Sub New(ByVal DatabaseToken As String, ByVal LogTrace As Boolean)
            Token = DatabaseToken
            Me.LogTrace = LogTrace

            'Perform the initialise.
            Me.InitialiseDataTransaction()
        End Sub

        ''' <summary>
        ''' Closes the connection without committing, so any uncommitted work is left to the
        ''' database to discard.
        ''' </summary>
        Protected Overrides Sub Finalize()
            'Destruction routine.
            Me.DestroyDataTransaction()
            MyBase.Finalize()
        End Sub

#End Region

#Region "Private Sub's"

        ''' <summary>
        ''' Builds a new helper on every call and opens its connection only when it is not already
        ''' open, then begins the transaction used by all later commands.
        ''' </summary>
        Private Sub InitialiseDataTransaction()
            m_objDataHelper = New DataHelper(Me.Token, Me.LogTrace)
            If m_objDataHelper.Connection.State <> ConnectionState.Open Then
                m_objDataHelper.Connection.Open()
            End If
            Me.Transaction = m_objDataHelper.Connection.BeginTransaction()
        End Sub

        ''' <summary>
        ''' Clears the transaction before closing the connection, so the next query call builds a
        ''' new helper and transaction.
        ''' </summary>
        Private Sub DestroyDataTransaction()
            m_objTransaction = Nothing

            If Not m_objDataHelper Is Nothing Then
                If m_objDataHelper.Connection.State <> ConnectionState.Closed Then
                    m_objDataHelper.Connection.Close()
                End If
                m_objDataHelper = Nothing
            End If

        End Sub

#End Region

#Region "Public sub's & Functions"

        ''' <summary>
        ''' Restarts the transaction if it is missing, runs the command inside it, and returns the
        ''' helper's affected-row count. The default -1 is returned only if the helper call itself
        ''' returns it.
        ''' </summary>
        Public Function ExecuteQuery(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter) As Integer
            Dim lngRowsAffected As Integer = -1

            Try

                If Me.Transaction Is Nothing = True Then
                    'The transaction was nolonger there, but the call is trying to use it. 
                    Call InitialiseDataTransaction()
                End If

                'Ensure that the connection object is reset to prevent the previous dataset from being used. 
                m_objDataSet = Nothing

                lngRowsAffected = m_objDataHelper.ExecuteQuery(Me.Transaction, QueryType, CommandText, CommandParameters)

                ' Exposes the helper's DataSet from this call, so DataSet always reflects the
                ' latest command.
                m_objDataSet = Me.DataHelper.DataSet

                Return (lngRowsAffected)

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

        End Function

        ''' <summary>
        ''' Same restart-then-run flow as ExecuteQuery. It returns the helper's success flag and
        ''' copies its DataSet.
        ''' </summary>
        Public Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter, ByVal TableName As String) As Boolean
            Dim blnResult As Boolean = False

            Try
                'Ensure that we have a connection. 
                If Me.Transaction Is Nothing = True Then
                    'The transaction was nolonger there, but the call is trying to use it.
                    Call InitialiseDataTransaction()
                End If

                'Ensure that the connection object is reset to prevent the previous dataset from being used. 
                m_objDataSet = Nothing

                blnResult = m_objDataHelper.GetDataSet(Me.Transaction, QueryType, CommandText, CommandParameters, TableName)

                m_objDataSet = Me.DataHelper.DataSet

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try


            Return blnResult
        End Function


        ''' <summary>
        ''' Overload without a table name. It otherwise matches the one above.
        ''' </summary>
        Public Function GetDataSet(ByVal QueryType As CommandType, ByVal CommandText As String, ByVal CommandParameters() As System.Data.IDbDataParameter) As Boolean
            Dim blnResult As Boolean = False

            ' Like the other overloads, this one builds a new helper, connection and transaction
            ' when the transaction is missing.
            Try
                'Ensure that we have a connection. 
                If Me.Transaction Is Nothing = True Then
                    'The transaction was nolonger there, but the call is trying to use it.
                    Call InitialiseDataTransaction()
                End If

                'Ensure that the connection object is reset to prevent the previous dataset from being used. 
                m_objDataSet = Nothing

                blnResult = m_objDataHelper.GetDataSet(Me.Transaction, QueryType, CommandText, CommandParameters)

                m_objDataSet = Me.DataHelper.DataSet


            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnResult
        End Function

        ''' <summary>
        ''' Requires a live transaction and throws if it is Nothing. After committing, the
        ''' connection is closed, so the next query starts a new transaction.
        ''' </summary>
        Public Sub Commit()

            Me.Transaction.Commit()
            Me.DestroyDataTransaction()

        End Sub

        ''' <summary>
        ''' Does nothing when there is no transaction. Otherwise it rolls back and closes the
        ''' connection, as Commit does.
        ''' </summary>
        Public Sub Rollback()
            If Me.Transaction Is Nothing = False Then
                Me.Transaction.Rollback()
                Call Me.DestroyDataTransaction()
            End If
        End Sub

#End Region
    End Class

End Namespace
