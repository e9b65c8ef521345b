' Provides a factory that builds a Client from a token and a trace flag, and an exception type
' that carries a client ID read from an INI file and a folder name. GetClient constructs the
' Client and returns it. The exception passes its message to the base Exception and keeps the
' other two values in its own properties.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports ADODB
Imports Spotlight.Data
Imports Spotlight.ClientServices
Imports Spotlight.ApplicationVariables
Imports Spotlight.Hash
Imports Spotlight.Utilities
Imports Spotlight.Enums

Namespace ClientServices
    Public Class Factory

        Public Function GetClient(ByVal Token As String, ByVal LogTrace As Boolean) As ClientServices.Client.Client
            Dim Client As Client.Client
            Try
                Client = New Client.Client(Token, LogTrace)
                Return Client
            Finally
                ' Clearing the local here does not change what the caller gets, because Return has
                ' already taken the reference before Finally runs.
                Client = Nothing
            End Try
        End Function

    End Class

    Public Class SpotlightClientSerivcesFolderExistsForDifferentClient
        Inherits Exception
        Private m_strCLIDInINIFile As String
        Private m_strFolderName As String

        Public Property CLIDInINIFile() As String
            Get
                Return m_strCLIDInINIFile
            End Get
            Set(ByVal Value As String)
                m_strCLIDInINIFile = Value
            End Set
        End Property

        Public Property FolderName() As String
            Get
                Return m_strFolderName
            End Get
            Set(ByVal Value As String)
                m_strFolderName = Value
            End Set
        End Property

        ''' <summary>
        ''' The base constructor takes the message; the two extra values are stored through the
        ''' property setters.
        ''' </summary>
        Public Sub New(ByVal Message As String, ByVal CLIDInINIFile As String, ByVal FolderName As String)
            MyBase.New(Message)
            Me.CLIDInINIFile = CLIDInINIFile
            Me.FolderName = FolderName
        End Sub
    End Class


End Namespace
