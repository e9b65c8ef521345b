' Pairs a name with an untyped value. Both fields start as Nothing and are stored and returned
' exactly as given, with no checks.
Option Explicit On 
Option Strict On 

Namespace Collections
    Public NotInheritable Class NameValue
#Region "Constructors"

        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        Private m_strName As String
        Private m_objValue As Object

        Public Property Name() As String
            Get
                Return m_strName
            End Get
            Set(ByVal Value As String)
                m_strName = Value
            End Set
        End Property

        ''' <summary>
        ''' Value is typed Object, so callers must cast what they read back.
        ''' </summary>
        Public Property Value() As Object
            Get
                Return m_objValue
            End Get
            Set(ByVal Value As Object)
                m_objValue = Value
            End Set
        End Property

#End Region


    End Class
End Namespace
