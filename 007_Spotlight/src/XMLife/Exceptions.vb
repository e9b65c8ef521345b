' Defines the exceptions raised while reading or saving parties from XMLifE data. The base type
' adds a PartyName that its constructor leaves unset, so the code that catches it fills the name
' in before rethrowing. In the shown Party code, Save does this for duplicates and
' Institution.SetProperties does it for wrong codes. Of the two subtypes, one names the lookup
' table and ID that failed, and the other carries the duplicate search result as a string.
Namespace XMLife
    Public Class SpotlightXMLLifePartyExcpetion
        Inherits Exception
        Private m_strPartyName As String

        Public Property PartyName() As String
            Get
                Return Me.m_strPartyName
            End Get
            Set(ByVal Value As String)
                Me.m_strPartyName = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the message is set here, so PartyName stays Nothing until a handler assigns it.
        ''' </summary>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class SpotlightXMLifeWrongCodeException
        Inherits SpotlightXMLLifePartyExcpetion
        Private m_strLookupTable As String
        Private m_strLookupTableID As String

        Public Property LookupTable() As String
            Get
                Return m_strLookupTable
            End Get
            Set(ByVal Value As String)
                m_strLookupTable = Value
            End Set
        End Property

        Public Property LookupTableID() As String
            Get
                Return m_strLookupTableID
            End Get
            Set(ByVal Value As String)
                m_strLookupTableID = Value
            End Set
        End Property

        Public Sub New(ByVal Message As String, ByVal LookupTable As String, ByVal LookupTableID As String)
            MyBase.New(Message)
            Me.LookupTable = LookupTable
            Me.LookupTableID = LookupTableID
        End Sub
    End Class

    Public Class SpotlightXMLifeDuplicatesException
        Inherits SpotlightXMLLifePartyExcpetion
        Private m_objDuplicates As String
        Public Property Duplicates() As String
            Get
                Return m_objDuplicates
            End Get
            Set(ByVal Value As String)
                m_objDuplicates = Value
            End Set
        End Property

        ''' <summary>
        ''' Party.ValidateForInsert passes the raw search result text here as Duplicates.
        ''' </summary>
        Public Sub New(ByVal Message As String, ByVal Duplicates As String)
            MyBase.New(Message)
            Me.Duplicates = Duplicates
        End Sub
    End Class
End Namespace
