Option Strict On
Option Explicit On 

Imports System.Xml
Namespace XMLife
    ''' <summary>
    ''' Base for one party that is either read from an OLifE document or loaded by CLID. The
    ''' document constructor works inside the caller's DataTransaction and can Save. The token
    ''' constructor works without a transaction and can export with GetAsXMLifE. The derived class
    ''' sets CSParty after the base constructor returns.
    ''' </summary>
    Friend MustInherit Class Party
        Implements IParty, Spotlight.Data.IDataTransaction 'Inheriting the interface will force the class and its inheritences to determine the UseTransaction variable when initilized.
        'Variables in the class that is of private scope.
#Region "Private Variables"
        Private m_blnLogTrace As Boolean
        Private m_strToken As String
        Private m_strXPath As String
        Private m_objFirstParty As XmlNode
        Private m_enumPartyType As Enums.PartyType
        Private m_enumClassMode As Enums.ClassMode
        'Declare internal variables that has no private properties that can be accessed.
        Private m_strCLID As String
        Private m_blnAllowDuplicates As Boolean 'Flag indicating whether you want the validation for duplicates.
        Private m_blnUseTransactions As Boolean 'Flag indicating whether to use transaction or not.
        Private m_objDataTransaction As Data.DataTransaction
        Private m_objParty As Object 'Object to hold the instance of the client services client class.
        Private m_objPartyNodeList As XmlNodeList 'List of all the parties in the given OLifE document.
        Private m_objRelationshipNodeList As XmlNodeList 'List of all the relationships in the given OLifE document.
        Private m_objHoldingsNodeList As XmlNodeList 'List of all the holdings in the given OLifE document.
        Private m_objAddresses As Addresses
        Private m_objPhones As Phones
        Private m_objHoldings As Holdings
        Private m_objStringWriter As IO.StringWriter 'XMLIFE String writer to which to write the XMLIFE
        Private m_objXMLifEWriter As XmlTextWriter 'A XMLWriter object onto which the OLifE is written.
#End Region
        'Properties in the class that is protected and cannot be accessed from outside the class (private or not)
#Region "Protected Properties"
        Protected ReadOnly Property Token() As String
            Get
                Return m_strToken
            End Get
        End Property
        Protected ReadOnly Property TypeOfParty() As Enums.PartyType
            Get
                Return m_enumPartyType
            End Get
        End Property
        Protected ReadOnly Property ClassMode() As Enums.ClassMode
            Get
                Return m_enumClassMode
            End Get
        End Property
        Protected Property LogTrace() As Boolean
            Get
                Return m_blnLogTrace
            End Get
            Set(ByVal value As Boolean)
                m_blnLogTrace = value
            End Set
        End Property
        Protected Property XPath() As String
            Get
                Return m_strXPath
            End Get
            Set(ByVal value As String)
                m_strXPath = value
            End Set
        End Property
        Protected Property FirstParty() As XmlNode
            Get
                Return m_objFirstParty
            End Get
            Set(ByVal value As XmlNode)
                m_objFirstParty = value
            End Set
        End Property
        Protected Property AllowDuplicates() As Boolean
            Get
                Return m_blnAllowDuplicates
            End Get
            Set(ByVal value As Boolean)
                m_blnAllowDuplicates = value
            End Set
        End Property
        Protected Property CSParty() As Object
            Get
                Return m_objParty
            End Get
            Set(ByVal value As Object)
                m_objParty = value
            End Set
        End Property
        Protected ReadOnly Property PartyNodeList() As XmlNodeList
            Get
                Return m_objPartyNodeList
            End Get
        End Property
        Protected ReadOnly Property RelationshipNodeList() As XmlNodeList
            Get
                Return m_objRelationshipNodeList
            End Get
        End Property
        Protected Property Addresses() As Addresses
            Get
                Return m_objAddresses
            End Get
            Set(ByVal value As Addresses)
                m_objAddresses = value
            End Set
        End Property
        Protected Property Phones() As Phones
            Get
                Return m_objPhones
            End Get
            Set(ByVal value As Phones)
                m_objPhones = value
            End Set
        End Property
        Protected Property Holdings() As Holdings
            Get
                Return m_objHoldings
            End Get
            Set(ByVal value As Holdings)
                m_objHoldings = value
            End Set
        End Property
        Protected Property XMLifEWriter() As XmlTextWriter
            Get
                Return m_objXMLifEWriter
            End Get
            Set(ByVal value As XmlTextWriter)
                m_objXMLifEWriter = value
            End Set
        End Property
#End Region
        'Private function that are used within this class.
#Region "Private Methods"
        'Method to validate whether the insert can take place. In this method we do all the business rule validations
        'We will do here the insert validation.
        'Raises an exception if duplicates are found.
        Private Function ValidateForInsert() As Boolean
            Dim blnIsValid As Boolean = False 'Boolean to determine whether there is already such a party.
            Try
                If Not Me.AllowDuplicates Then 'Means do the duplicate validation.
                    Dim _client As Spotlight.ClientServices.Client.Individual
                    Dim strSearchResult As String 'The string of search XML.
                    Dim strFirstName As String
                    Dim strLastName, strSearchTerm As String
                    Dim dtmBirthDate As Date

                    If TypeOf CSParty Is Spotlight.ClientServices.Client.Individual Then
                        'Do the search for individual Duplicates
                        _client = CType(m_objParty, Spotlight.ClientServices.Client.Individual) 'Force an instance to the client services client object.
                        Call XMLLifeFunctions.SetValue(strFirstName, FirstParty, "Person/FirstName")
                        Call XMLLifeFunctions.SetValue(strLastName, FirstParty, "Person/LastName")
                        Call XMLLifeFunctions.SetValue(dtmBirthDate, FirstParty, "Person/BirthDate")
                        ' The birth date is passed as both the lower and the upper bound, so only
                        ' the same first name, last name and exact birth date count as a
                        ' duplicate.
                        strSearchResult = _client.SearchIndividual(_client.GetLoginParentCLID, strFirstName, strLastName, dtmBirthDate, dtmBirthDate)
                    ElseIf TypeOf CSParty Is Spotlight.ClientServices.Client.Company Then
                        'Do the validation on Company property AllowsDuplictaes.
                        Dim _company As Spotlight.ClientServices.Client.Company
                        _company = CType(m_objParty, Spotlight.ClientServices.Client.Company) 'Force an instance to the client services client object.
                        ' For a company only FullName is searched; strFirstName is just reused to
                        ' hold it.
                        Call XMLLifeFunctions.SetValue(strFirstName, FirstParty, "FullName")
                        strSearchResult = _company.SearchCompany(_company.GetLoginParentCLID, strFirstName)
                    End If
                    ' A search that finds nothing returns text containing "<Error>", and that
                    ' marker is what lets the insert go ahead. Any other reply is treated as a
                    ' match and is carried in the exception.
                    If strSearchResult.IndexOf("<Error>") > -1 Then
                        blnIsValid = True
                    Else
                        Throw New SpotlightXMLifeDuplicatesException("There is already a party with the same criteria in the system.", strSearchResult)
                    End If
                Else
                    blnIsValid = True
                End If
            Catch ex As SpotlightXMLifeDuplicatesException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnIsValid
        End Function
        'Function to refresh the Content of the Client object with the original content before updating the values.
        Private Function RefreshOjectForUpdate() As Boolean
            Dim blnRefresh As Boolean = False
            Try
                ' Refresh loads the client by CLID within the login parent's scope. Any kind other
                ' than Individual or Company returns False, which stops Save.
                If TypeOf CSParty Is Spotlight.ClientServices.Client.Individual Then
                    Dim _client As Spotlight.ClientServices.Client.Individual
                    _client = CType(m_objParty, Spotlight.ClientServices.Client.Individual) 'Force an instance to the client services client object.
                    blnRefresh = _client.Refresh(_client.GetLoginParentCLID, Me.CLID) 'Refresh the current object with information from the database.
                ElseIf TypeOf CSParty Is Spotlight.ClientServices.Client.Company Then
                    Dim _client As Spotlight.ClientServices.Client.Company
                    _client = CType(m_objParty, Spotlight.ClientServices.Client.Company) 'Force an instance to the client services client object.
                    blnRefresh = _client.Refresh(_client.GetLoginParentCLID, Me.CLID) 'Refresh the current object with information from the database.
                Else
                    'Do nothing.
                    blnRefresh = False
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRefresh
        End Function
        'Function used to update the changed values on the database.
        Private Function UpdateChanges() As Boolean
            Dim lblnUpdate As Boolean = False 'Boolean to determine if the update went correctly.
            Dim _individual As Spotlight.ClientServices.Client.Individual 'Object to hold the individual client instance.
            Dim _company As Spotlight.ClientServices.Client.Company 'Object to hold the company client instance.
            Try
                If TypeOf CSParty Is Spotlight.ClientServices.Client.Individual Then 'If the object is an individual client type.
                    _individual = CType(CSParty, Spotlight.ClientServices.Client.Individual) 'Force an instance to the client services client object.
                    lblnUpdate = _individual.Update() 'Write the current object to the database.
                    ' For a new individual, the default client assumptions are copied from the
                    ' global set using the CLID that Update just assigned. Its result replaces the
                    ' Update result, so a failure here makes Save return False after the client
                    ' row is already written. Companies get no such step.
                    If lblnUpdate Then
                        'If the insert of the party was successful then insert the dependants.
                        If ClassMode = Enums.ClassMode.Insert Then
                            lblnUpdate = _individual.InsertClientAssumptionsfromGlobal(_individual.CLID) 'Insert the Default Client Assumptions for the currently assigned Global asumption detail set
                        End If
                    End If
                ElseIf TypeOf CSParty Is Spotlight.ClientServices.Client.Company Then
                    _company = CType(CSParty, Spotlight.ClientServices.Client.Company) 'Force an instance to the client services client object.
                    lblnUpdate = _company.Update() 'Write the current object to the database.
                Else
                    'Do nothing.
                    lblnUpdate = False
                End If
            Catch ex As SpotlightXMLifeDuplicatesException 'Catch only this type of error because it will be catched in the above block.
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                _individual = Nothing
                _company = Nothing
            End Try
            Return lblnUpdate
        End Function
        'This function checks whether the type of party in the class is the same as
        'the type of party in the XMLIfe object.
        Private Function IsPartyCorrectType() As Boolean
            Dim blnIsCorrectParty As Boolean = False 'Flag that tells whether good or bad choice.
            Dim objName As XmlNode 'Objetct to hold the name of the party as it is in the document
            Try
                ' A Person child marks the node as a person. Every other party type must lack it,
                ' so an Institution request against a node with Person fails.
                objName = FirstParty.SelectSingleNode("Person") 'Returns a person if the node is a person.
                If Me.TypeOfParty = Enums.PartyType.Person Then
                    'If the type of party declared is a person then...
                    If objName IsNot Nothing Then 'If the name is found then is good.
                        blnIsCorrectParty = True
                    End If
                Else
                    'Else if the type of party node is not a person then...
                    If objName Is Nothing Then 'If a name is found then is an incorrect party being constructed.
                        blnIsCorrectParty = True
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                objName = Nothing
            End Try
            Return blnIsCorrectParty
        End Function
        'This method validates the correctness of the CLID that has been passed
        Private Sub ValidateTypeOfCLID()
            Dim aobjParameters(0) As System.Data.IDbDataParameter
            Dim objHelper As Data.DataHelper 'Variable to hold the data helper object.
            Dim blnMatch As Boolean
            Dim strError As String

            Try
                If Me.UseTransactions = False Then objHelper = New Data.DataHelper(Me.Token, Me.LogTrace)
                'Oblect definition.
                aobjParameters(0) = Data.SQLFunctions.InitializeParameter("@CLID", SqlDbType.VarChar, 255, Me.CLID)
                ' fCompany is set to the opposite of the requested kind. An Institution request
                ' looks for fCompany = 0 and a Person request looks for fCompany = 1, so any row
                ' found means the CLID belongs to the other kind. Finding no row at all passes
                ' here, so the CLID's existence has to be checked later by a Refresh.
                Dim strSQL As String = "Select * from T_CLient where CLID = @CLID and fCompany = " & Convert.ToString(IIf(Me.TypeOfParty = Enums.PartyType.Institution, "0", "1"))

                If Me.UseTransactions Then
                    blnMatch = Me.DataTransaction.GetDataSet(CommandType.Text, strSQL, aobjParameters)
                Else
                    blnMatch = objHelper.GetDataSet(CommandType.Text, strSQL, aobjParameters)
                End If
                If blnMatch Then 'If the query ran then check whether a client of the other type was found.
                    ' The result is read from objHelper, which exists only when UseTransactions is
                    ' False. The only caller is the token constructor, which sets that flag before
                    ' calling.
                    If Data.SQLFunctions.HasData(objHelper.DataSet, 0) Then
                        strError = "You are trying to get " & Convert.ToString(IIf(Me.TypeOfParty = Enums.PartyType.Institution, "an institutions ", "a persons ")) & _
                                     "details by passing " & Convert.ToString(IIf(Me.TypeOfParty = Enums.PartyType.Institution, "persons ", "institutions ")) & "details."
                        Throw New Exception(strError)
                    Else
                        'Do nothing.
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Clear the memory.
                objHelper = Nothing
            End Try
        End Sub
#End Region
        'Public properties and methods
#Region "Public Properties"
        Public ReadOnly Property CLID() As String Implements IParty.CLID
            Get
                Return m_strCLID
            End Get
        End Property
#End Region
        'Public methods and functions.
#Region "Public Methods"
        'The Save function is used to make up the persistent content of the class against the database.
        Public Function Save() As Boolean Implements IParty.Save
            Dim blnSave As Boolean = False 'Return value of the function.
            Dim blnChecked As Boolean = False 'Flag indicating whether the construction of the object went successfull.

            Try
                ' An insert is checked for duplicates first. An update first reloads the stored
                ' client, so SetProperties only overlays the fields present in the XML onto the
                ' current database values.
                If Me.ClassMode = Enums.ClassMode.Insert Then
                    'Validate the Object for insert.
                    blnChecked = Me.ValidateForInsert()
                Else
                    'Validate the Object for update.
                    blnChecked = Me.RefreshOjectForUpdate()
                End If
                'Check the validity of the object.
                If blnChecked Then
                    'If the object is valid then set up the objects properties. If the mode is update the this object was cerated on a refresh and will
                    'now refresh the properties with the ones in XML folder.
                    blnChecked = Me.SetProperties()
                    If blnChecked Then
                        'Means the construct went well with the methods.
                        blnChecked = Me.UpdateChanges()
                        If blnChecked Then
                            'Means the update of the object and dependants were all updated. In the DB. Then...
                            'Select the CLID property of the _Client object. 
                            m_strCLID = CType(CSParty, Spotlight.ClientServices.Client.Client).CLID
                        End If
                    End If
                End If
                ' A step that reports False ends Save with False rather than an exception. Nothing
                ' written before that point is undone here, so any rollback rests with whoever
                ' owns the DataTransaction.
                blnSave = blnChecked
            Catch ex As SpotlightXMLifeDuplicatesException
                ' objDuplicate is the same instance as ex, so the name set from FullName travels
                ' with the rethrown exception.
                Dim objDuplicate As SpotlightXMLifeDuplicatesException = ex
                Call XMLLifeFunctions.SetValue(objDuplicate.PartyName, Me.FirstParty, "FullName")
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try

            Return blnSave
        End Function
        'Function to return the content of the object as an OLifEXML file.
        Public Function GetAsXMLifE() As String Implements IParty.GetAsXMLifE
            Dim sResult As String
            ' The element order is fixed: holdings first under OLifE, then one Party holding the
            ' type-specific part, addresses, phones, Client, risk and extensions.
            Try
                'Initialize the XMLifE privilege.
                Me.XMLifEWriter.WriteStartElement("OLifE")
                'Write the holdings portion of the XMLIFE.
                Me.Holdings.WriteXMLifE(CType(CSParty, Spotlight.ClientServices.Client.Client), Me.XMLifEWriter)
                'Create the party node and the id attribute.
                Me.XMLifEWriter.WriteStartElement("Party")
                ' The id is written as "Party_" plus the CLID, the same form the document
                ' constructor strips back to a CLID.
                Me.XMLifEWriter.WriteAttributeString("id", "Party_" & Me.CLID)
                'Write the main person and the subtype.
                Me.WriteXMLifE()
                'Write the addresses if there are any to the XMLIFE document.
                Me.Addresses.WriteXMLifE(CType(CSParty, Spotlight.ClientServices.Client.Client), Me.XMLifEWriter)
                'Write the phones if they are there.
                Me.Phones.WriteXMLifE(CType(CSParty, Spotlight.ClientServices.Client.Client), Me.XMLifEWriter)
                'Write the Client Node.
                Me.XMLifEWriter.WriteStartElement("Client")
                ' EstTaxBracket is always written, and always empty.
                Me.XMLifEWriter.WriteElementString("EstTaxBracket", "")
                XMLLifeFunctions.WriteXMLifE_TC(Me.XMLifEWriter, Me.Token, Me.LogTrace, "PrefLanguage", "TL_Language", CType(CSParty, Spotlight.ClientServices.Client.Client).LanguageID.ToString)
                'Close the Client Node.
                Me.XMLifEWriter.WriteEndElement()
                Me.WriteXMLifeRisk() 'Write the XMLife Risk element.
                Me.WriteXMLifeOLifEExtensions() 'Write the XMLife OLifeExtentions element.
                Me.XMLifEWriter.WriteEndElement() 'Close the Party node.
                'Close the OLifE node.
                Me.XMLifEWriter.WriteEndElement()
                'Convert the stringwriter value to XMLifE string.
                sResult = m_objStringWriter.ToString()

                ' Both writers are closed after one document, so GetAsXMLifE can be called only
                ' once per instance.
                Me.m_objStringWriter.Close()
                'Close the XMLifEWriter.
                Me.XMLifEWriter.Close()
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return sResult
        End Function
#End Region
        'Property to determine whether the object should use transactions from outside or not.
        Public ReadOnly Property UseTransactions() As Boolean Implements Spotlight.Data.IDataTransaction.UseTransactions
            Get
                Return m_blnUseTransactions
            End Get
        End Property
        'Property to get the database transaction object.
        Public ReadOnly Property DataTransaction() As Data.DataTransaction Implements Spotlight.Data.IDataTransaction.DataTransaction
            Get
                ' Only the document constructor sets UseTransactions, so in token mode this is
                ' always Nothing.
                If UseTransactions Then
                    Return m_objDataTransaction
                Else
                    Return Nothing
                End If
            End Get
        End Property
        'Abstract Subs and functions that have to be definbed in the levels below.
#Region "Abstract Methods"
        'Abstract Sub to write the type specific XML life XMLifE.
        Protected Overridable Sub WriteXMLifE()
        End Sub
        'Abstract Sub to write the type specific XML life Risk XMLifE.
        Protected Overridable Sub WriteXMLifeRisk()
        End Sub
        'Abstract Sub to write the type specific XML life OliFeExtentions.
        Protected Overridable Sub WriteXMLifeOLifEExtensions()
        End Sub
        'Abstract Function to write the type specific XML Risk Properties.
        Protected Overridable Function SetRiskProperties() As Boolean
            ' The default has nothing to set and reports success.
            Return True
        End Function
        'Function to set the common properties of the party.
        Protected Overridable Function SetProperties() As Boolean
            ' Overrides set their own fields and then call this base version, as Institution does.
            ' This version fills the common client fields and the child collections.
            Dim blnResult As Boolean = False
            Dim blnResult1 As Boolean = False
            Try
                Dim _client As Spotlight.ClientServices.Client.Client = CType(CSParty, Spotlight.ClientServices.Client.Client)
                'Set the common system and personal settings of the object.
                'Code snippet that handles the system properties.
                If ClassMode = Enums.ClassMode.Insert Then
                    'Setting the client as primary in the network and determining the n number of the client.
                    _client.IsPrimaryRecord = True
                    ' System fields are set only on insert, so an update keeps the stored primary
                    ' flag, client type and record type.
                    _client.ClientType = XMLLifeFunctions.GetClientTypeID(Me.DataTransaction)
                    _client.RecordTypeID = 1
                End If
                'Get the personal information of the client.
                If XMLLifeFunctions.HasElement(Me.FirstParty, "Client/PrefLanguage", "tc") Then Call XMLLifeFunctions.SetValue(_client.LanguageID, Me.DataTransaction, Me.FirstParty, "Client/PrefLanguage", "tc", "Client Languages")
                ' Clearing _client only drops this local reference; CSParty still holds the same
                ' client for the calls below.
                _client = Nothing
                'Methods included as shared methods that should be called.
                blnResult = Me.Addresses.SetProperties(CType(CSParty, Spotlight.ClientServices.Client.Client))
                ' Each step runs only if the one before returned True, in this order: addresses,
                ' phones, e-mail addresses, then holdings.
                If blnResult Then blnResult = Me.Phones.SetProperties(CType(CSParty, Spotlight.ClientServices.Client.Client), Enums.PhoneType.Phone)
                If blnResult Then blnResult = Me.Phones.SetProperties(CType(CSParty, Spotlight.ClientServices.Client.Client), Enums.PhoneType.Email)
                ' Holdings receives every Holding node of the document, as selected in the
                ' document constructor.
                If blnResult Then blnResult = Me.Holdings.SetProperties(CType(CSParty, Spotlight.ClientServices.Client.Client), m_objHoldingsNodeList)
                blnResult1 = blnResult
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnResult1
        End Function
#End Region
#Region "New"
        'Constructor that takes an existing DataTransaction object, type of party to be created, and 
        'XmlNodeList that holds a list of party XmlNode objects
        Public Sub New(ByVal DataTransaction As Data.DataTransaction, ByVal TypeOfParty As Enums.PartyType, ByVal OLifePartyNodeList As XmlNodeList, ByVal XMLifEDocument As XmlDocument, ByVal AllowDuplicates As Boolean)
            ' Must be set before anything reads Me.DataTransaction below. That property returns
            ' Nothing while UseTransactions is False, and the token and LogTrace reads further
            ' down depend on it.
            m_blnUseTransactions = True
            m_objDataTransaction = DataTransaction
            m_enumPartyType = TypeOfParty
            ' Only the first Party node is loaded into this object; the whole list is kept in
            ' PartyNodeList.
            Me.FirstParty = OLifePartyNodeList(0) 'Assign the first node to the member veriable.
            'Check if the type of party that you are trying to create is the same as the one in the party that you pass.
            If Not IsPartyCorrectType() Then
                Throw New Exception("The OLife that you supplied and the type of party that you try to create is of different " & vbCrLf & _
                                       "types. The one is a person and the other an institution. Please verify either the OLife " & vbCrLf & _
                                    "document or the party type you try to create.")
            End If

            m_strToken = Me.DataTransaction.Token
            Me.LogTrace = Me.DataTransaction.LogTrace
            'If the type of party mode is correct then...
            'Declare/instantiate internal variables.
            Dim _strCLID As String = FirstParty.Attributes.GetNamedItem("id").InnerXml.Replace("Party_", "")
            If Spotlight.Text.Regex.IsMatch(Spotlight.Enums.RegularExpression.GUID, _strCLID) Then
                'If the CLID is a valid GUID then...
                m_strCLID = _strCLID
            Else
                'Else if the CLID is not a valid GUID (includes n number) then...
                m_strCLID = ""
            End If
            If m_strCLID.Trim.Length > 0 Then
                m_enumClassMode = Enums.ClassMode.Update
            Else
                m_enumClassMode = Enums.ClassMode.Insert
            End If
            'Lists of inner objects that are for this party.
            m_objPartyNodeList = OLifePartyNodeList
            ' These paths are relative to the document, so its root element must be OLifE. All
            ' Relation and Holding nodes are taken, not just those of the first party.
            Dim Xpath As String = "OLifE/Relation" 'Select all the child OLifE/Relation nodes
            m_objRelationshipNodeList = XMLifEDocument.SelectNodes(Xpath)
            Xpath = "OLifE/Holding" 'Select all the child OLifE/Holding nodes
            m_objHoldingsNodeList = XMLifEDocument.SelectNodes(Xpath)
            m_blnAllowDuplicates = AllowDuplicates
            'Initialize Addresses, phones and holdings.
            Me.Addresses = New Addresses(Me.DataTransaction, Me.ClassMode, Me.FirstParty)
            Me.Phones = New Phones(Me.DataTransaction, Me.ClassMode, Me.FirstParty)
            Me.Holdings = New Holdings(Me.DataTransaction, Me.ClassMode, Me.FirstParty)
        End Sub
        'Constructor takes a login token (Guid), CLID (Guid).
        Public Sub New(ByVal Token As String, ByVal TypeOfParty As Enums.PartyType, ByVal CLID As String, ByVal LogTrace As Boolean)
            Me.m_blnUseTransactions = False
            ' A non-GUID CLID is refused before any member is set.
            If Not Spotlight.Text.Regex.IsMatch(Spotlight.Enums.RegularExpression.GUID, CLID) Then Throw New Exception("The CLID you have supplied does not conform to the GUID validation rules.")
            'Set the member variables.
            m_strCLID = CLID
            m_enumClassMode = Enums.ClassMode.Update 'Set the mode to update as this object will constructed to be persistent.
            m_enumPartyType = TypeOfParty
            m_strToken = Token
            Me.LogTrace = LogTrace
            'Validate if the CLID that has been passed is of the same type that is requested to be constructed.
            ValidateTypeOfCLID()
            'Initialize the XmlWriters required to write the XMLIFE.
            m_objStringWriter = New IO.StringWriter()
            ' The writers are created only in this constructor. An object built from a document
            ' has none, so GetAsXMLifE works only on objects built from a token and CLID.
            m_objXMLifEWriter = New XmlTextWriter(m_objStringWriter)

            'Initialize Addresses, phones and holdings.
            Me.Addresses = New Addresses(Me.Token, Me.ClassMode, Me.FirstParty, Me.LogTrace)
            ' FirstParty is Nothing in this mode, because no document is read, so the child
            ' objects get no party node.
            Me.Phones = New Phones(Me.Token, Me.ClassMode, Me.FirstParty, Me.LogTrace)
            Me.Holdings = New Holdings(Me.Token, Me.ClassMode, Me.FirstParty, Me.LogTrace)
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Party for an organisation, held in a Company client. Its Party node must not contain a
    ''' Person node.
    ''' </summary>
    Friend Class Institution
        Inherits Party
        '************************************ Overriding methods that are invoked from the parent class. Must be protected ****************************
#Region "Protected Methods"
        'PROTECTED Function that handles the writing of XMLIFE that is Specific to Institutions party
        Protected Overrides Sub WriteXMLifE()
            Try
                Dim _client As Spotlight.ClientServices.Client.Company = CType(CSParty, Spotlight.ClientServices.Client.Company)
                With _client
                    'Write the company root element.
                    'Write the PartyTypeCode.
                    Me.XMLifEWriter.WriteStartElement("PartyTypeCode")
                    Me.XMLifEWriter.WriteAttributeString("tc", "2")
                    Me.XMLifEWriter.WriteString("Organization")
                    Me.XMLifEWriter.WriteEndElement()
                    'Write the Full name of the Party.
                    Me.XMLifEWriter.WriteElementString("FullName", .TradeName)
                    Me.XMLifEWriter.WriteElementString("IDReferenceNo", .RegistrationNo)
                    ' IDReferenceType is written only for a non-blank registration number, while
                    ' IDReferenceNo above is written even when it is empty.
                    If Not .RegistrationNo Is Nothing Then
                        If .RegistrationNo.Trim.Length > 0 Then
                            'Write the id reference type here.
                            Me.XMLifEWriter.WriteStartElement("IDReferenceType")
                            Me.XMLifEWriter.WriteAttributeString("tc", XmlConvert.ToString(14))
                            Me.XMLifEWriter.WriteString("Company registration number")
                            Me.XMLifEWriter.WriteEndElement()
                        End If
                    End If
                    'Write the Institutional information to the xml stream.
                    Me.XMLifEWriter.WriteStartElement("Organization")
                    XMLLifeFunctions.WriteXMLifE_TC(Me.XMLifEWriter, Me.Token, Me.LogTrace, "OrgForm", "TL_CoType", .CompanyType.ToString)
                    Me.XMLifEWriter.WriteElementString("AbbrName", .AbbrevName)
                    Me.XMLifEWriter.WriteEndElement() 'Close the Organisation node.
                End With
                ' The base version writes nothing; the call keeps the override chain intact.
                MyBase.WriteXMLifE()
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub
        'PROTECTED Function that handles the setting up of the Objects properties.
        Protected Overrides Function SetProperties() As Boolean
            Dim blnResult As Boolean = False
            Dim blnResult1 As Boolean = False
            Dim _Company As Spotlight.ClientServices.Client.Company
            Try
                _Company = CType(CSParty, Spotlight.ClientServices.Client.Company)
                'Set Its properties first then update the data.
                With _Company
                    'Set the company personal information.
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "IDReferenceNo") Then Call XMLLifeFunctions.SetValue(.ReferenceNumber, Me.FirstParty, "IDReferenceNo")
                    ' FullName fills Name, CompanyName and TradeName alike; export writes FullName
                    ' from TradeName.
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "FullName") Then Call XMLLifeFunctions.SetValue(.Name, Me.FirstParty, "FullName")
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "FullName") Then Call XMLLifeFunctions.SetValue(.CompanyName, Me.FirstParty, "FullName")
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "FullName") Then Call XMLLifeFunctions.SetValue(.TradeName, Me.FirstParty, "FullName")
                    ' OrgForm is mapped through the lookup on its tc attribute. Fields whose
                    ' element is missing keep their current values, which on an update are the
                    ' ones just reloaded.
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Organization/OrgForm", "tc") Then Call XMLLifeFunctions.SetValue(.CompanyType, Me.DataTransaction, Me.FirstParty, "Organization/OrgForm", "tc", "Organization Form")
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Organization/AbbrName") Then Call XMLLifeFunctions.SetValue(.AbbrevName, Me.FirstParty, "Organization/AbbrName")
                End With
                'Methods included as shared methods that should be called.
                blnResult1 = MyBase.SetProperties()
            Catch ex As SpotlightXMLifeWrongCodeException
                ' ex is the same instance, so the party name set here from FullName goes out with
                ' the rethrow. The base SetProperties also rethrows this type, so its failures
                ' arrive here too.
                Dim wrongPartyCode As SpotlightXMLifeWrongCodeException = ex
                With wrongPartyCode
                    'First set the name of the party here.
                    Call XMLLifeFunctions.SetValue(.PartyName, FirstParty, "FullName")
                    Throw ex
                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                _Company = Nothing
            End Try
            Return blnResult1
        End Function
#End Region
        'Public methods or properties or functions.
#Region "New"
        'Constructor that takes a Type of party and an OLifE element.
        Public Sub New(ByVal DataTransaction As Data.DataTransaction, ByVal XMLifEDocument As XmlDocument, ByVal OLifePartyNodeList As XmlNodeList, Optional ByVal AllowDuplicates As Boolean = False)
            MyBase.New(DataTransaction, Enums.PartyType.Institution, OLifePartyNodeList, XMLifEDocument, AllowDuplicates)
            ' The Company client is created only after the base constructor has checked the
            ' document, and it is given the caller's DataTransaction.
            CSParty = New Spotlight.ClientServices.Client.Company(Me.DataTransaction)
        End Sub
        'Constructor that takes a Type of party and a Login Token (Guid) and a CLID (Guid).
        Public Sub New(ByVal Token As String, ByVal CLID As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, Enums.PartyType.Institution, CLID, LogTrace)
            CSParty = New Spotlight.ClientServices.Client.Company(Me.Token, Me.LogTrace)
            ' The base check only rejects a CLID of the other kind. This Refresh is what confirms
            ' that the client exists and is reachable from the login group.
            If Not CType(CSParty, Spotlight.ClientServices.Client.Company).Refresh(CType(CSParty, Spotlight.ClientServices.Client.Company).GetLoginParentCLID, CLID) Then
                Throw New Exception("Client does not exist on database or you try to access a client that is not in your login group.")
            End If
        End Sub
#End Region
    End Class
End Namespace
