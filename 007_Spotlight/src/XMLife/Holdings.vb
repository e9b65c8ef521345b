' Links a party's holdings to a Banks object, which does the actual work: it writes holdings into
' an XMLifE stream and applies holding nodes to a client before an update. The two constructors
' set up two modes. One takes a login token and uses no transaction. The other takes a shared
' DataTransaction and reads the token and trace flag from it. In both, the fields are set first
' and the Banks object is built last with the same mode and party node.
Imports System.Xml
Namespace XMLife
    Friend Class Holdings
        Implements Spotlight.Data.IDataTransaction
        'Variables in the class that is of private scope.
#Region "Private Variables"
        Private m_blnLogTrace As Boolean
        Private m_strToken As String
        Private m_objXMLPartyNode As XmlNode
        ''' <summary>
        ''' Insert or Update mode, fixed at construction and handed to Banks unchanged.
        ''' </summary>
        Private m_enumClassMode As Enums.ClassMode
        Private m_blnUseTransactions As Boolean
        Private m_objDataTransaction As Data.DataTransaction
        Private m_objBanks As Banks
#End Region
        'Properties in the class that is protected and cannot be accessed from outside the class (private or not)
#Region "Private Properties"
        Private ReadOnly Property Token() As String
            Get
                Return m_strToken
            End Get
        End Property
        Private ReadOnly Property ClassMode() As Enums.ClassMode
            Get
                Return m_enumClassMode
            End Get
        End Property
        Private Property LogTrace() As Boolean
            Get
                Return m_blnLogTrace
            End Get
            Set(ByVal value As Boolean)
                m_blnLogTrace = value
            End Set
        End Property
        Private Property XMLPartyNode() As XmlNode
            Get
                Return m_objXMLPartyNode
            End Get
            Set(ByVal value As XmlNode)
                m_objXMLPartyNode = value
            End Set
        End Property
        Protected Property Banks() As Banks
            Get
                Return m_objBanks
            End Get
            Set(ByVal value As Banks)
                m_objBanks = value
            End Set
        End Property
#End Region
        'Property whether the class will use transaction in external object or not.
        Public ReadOnly Property UseTransactions() As Boolean Implements Spotlight.Data.IDataTransaction.UseTransactions
            Get
                Return m_blnUseTransactions
            End Get
        End Property
        'The database transaction object.
        Public ReadOnly Property DataTransaction() As Data.DataTransaction Implements Spotlight.Data.IDataTransaction.DataTransaction
            Get
                ' Without transactions this returns Nothing, so code that uses the shared
                ' interface must check UseTransactions first.
                If UseTransactions Then
                    Return m_objDataTransaction
                Else
                    Return Nothing
                End If
            End Get
        End Property
#Region "WriteXML"
        'Public function that invokes the sub methods to write the OLifE
        Public Sub WriteXMLifE(ByVal Client As Spotlight.ClientServices.Client.Client, ByRef XMLifeWriter As XmlTextWriter)
            Try
                Me.Banks.WriteXMLifE(Client, XMLifeWriter)
            Catch ex As SpotlightXMLifeWrongCodeException
                ' Wrong-code exceptions keep their type, so the party layer can catch them and add
                ' the party name. Every other failure becomes a plain Exception that holds the
                ' original's full text, so its type is lost.
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub
        'Public Function to set the properties of the Client before its Update.
        Public Function SetProperties(ByRef Client As Spotlight.ClientServices.Client.Client, ByVal HoldingNodeList As XmlNodeList) As Boolean
            Dim blnResult As Boolean = False 'Variable to hold the functions return value.
            Dim blnResult1 As Boolean = False
            Try
                ' The result is Banks' own success flag, and Party.SetProperties only reaches this
                ' call after addresses and phones succeed.
                blnResult1 = Me.Banks.SetProperties(Client, HoldingNodeList)
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnResult1
        End Function
#End Region
#Region "New"
        'The constructor for the Holdings class.
        Public Sub New(ByVal Token As String, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As XmlNode, ByVal LogTrace As Boolean)
            MyBase.New()
            ' The token constructor never sets the transaction field, and this flag makes
            ' DataTransaction return Nothing.
            m_blnUseTransactions = False
            m_strToken = Token
            m_enumClassMode = ClassMode
            m_objXMLPartyNode = XMLPartyNode
            m_blnLogTrace = LogTrace
            ' Built last because it reads the fields just assigned through the properties.
            m_objBanks = New Banks(Me.Token, Me.ClassMode, Me.XMLPartyNode, Me.LogTrace)
        End Sub
        'The constructor for the Holdings Class.
        Public Sub New(ByVal DataTransaction As Data.DataTransaction, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As XmlNode)
            MyBase.New()
            ' The flag and the transaction field must be set before Token and LogTrace are read
            ' below. While the flag is False the DataTransaction property returns Nothing, and
            ' those reads would fail.
            Me.m_blnUseTransactions = True
            m_objDataTransaction = DataTransaction
            m_enumClassMode = ClassMode
            m_objXMLPartyNode = XMLPartyNode
            m_strToken = Me.DataTransaction.Token
            m_blnLogTrace = Me.DataTransaction.LogTrace
            ' Here Banks gets the shared transaction object instead of a token.
            m_objBanks = New Banks(Me.DataTransaction, Me.ClassMode, Me.XMLPartyNode)
        End Sub
#End Region
    End Class
End Namespace
