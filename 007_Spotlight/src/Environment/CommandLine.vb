Option Explicit On 

Imports System
Imports Microsoft.VisualBasic
Imports Spotlight.Collections

Namespace Environment

#Region "CommandLine"
''' <summary>
''' Object to manage the commandline that is passed as a string of parameters and values
''' </summary>
''' <remarks>
''' The object uses NameValue objects to manage each parameter passed via the commandline
''' </remarks>
Public NotInheritable Class CommandLine

#Region "Private Members"
    ''' <summary>
    ''' Collection used to store the parameters passed in the commandline
    ''' </summary>
    ''' <remarks>
    ''' The item is used to determine the lowerbound and upperbound, as well as the Item index values
    ''' </remarks>
    ' * ----------------------------------------------------------------------
    ' * Private Variables
    ' * ----------------------------------------------------------------------
    Private m_colCommandLineParameters As Collection

#End Region

#Region "Methods"

    ''' <summary>
    ''' Stream the values of the commandline from a string format into a readable format to be easily stored
    ''' </summary>
    ''' <remarks>
    ''' The function will return the streamed out values in a delimited format
    ''' </remarks>
    Public Function StreamOut() As String

        ' * ----------------------------------------------------------------------
        ' * Return values from function
        ' * ----------------------------------------------------------------------  
        Dim intCommandLineIndex As Int16
        Dim strCommandLine As String

        ' * ----------------------------------------------------------------------
        ' * 
        ' * Stream the commandline data into a custom delimited string for easy storing
        ' * 
        ' * ----------------------------------------------------------------------
        Try
            ' Output starts empty, so an empty collection returns "" rather than Nothing.
            strCommandLine = ""
            ' The Visual Basic Collection is 1-based; with no parameters the loop does not run and
            ' an empty string is returned.
            For intCommandLineIndex = 1 To m_colCommandLineParameters.Count
                ' Each pair is written as "/Name:Value " with a trailing space, the shape StreamIn
                ' reads. For example, Name "Level" with Value 3 gives "/Level:3 ".
                strCommandLine &= "/" & _
                   m_colCommandLineParameters.Item(intCommandLineIndex).Name & ":" & _
                   CStr(m_colCommandLineParameters.Item(intCommandLineIndex).Value) & _
                   " "
            Next
        Catch e As System.Exception
            ' The rethrow keeps the original exception's full text, stack included, as the message
            ' of a plain System.Exception; the original type is lost.
            Throw New System.Exception(e.ToString())
        End Try
        Return strCommandLine
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Sets the value of the parameter that corresponds to the Name that is passed
    ''' </summary>
    ''' <remarks>
    ''' There is no Set property for GetValue for Obvious Reasons
    ''' </remarks>
    Default  Public WriteOnly Property SetValue(ByVal Name As String) As Object
        Set(ByVal Value As Object)
            ' * ----------------------------------------------------------------------
            ' * Variables
            ' * ----------------------------------------------------------------------
            Dim objNameValue As NameValue
            objNameValue = New NameValue
            ' * ----------------------------------------------------------------------
            ' * 
            ' * Set Methods for Commandline 
            ' * use custom Namevalue object to accept values
            ' * 
            ' * ----------------------------------------------------------------------
            Try
                With objNameValue
                    .Name = Name
                    .Value = Value
                End With
                ' The name is the collection key, so setting a name that is already present
                ' replaces the value in place. Keys of a Visual Basic Collection ignore case.
                If m_colCommandLineParameters.Contains(objNameValue.Name) Then
                    m_colCommandLineParameters.Item(objNameValue.Name).Value = Value
                Else
                    m_colCommandLineParameters.Add(objNameValue, objNameValue.Name)
                End If
            Catch e As System.Exception
                Throw New System.Exception(e.ToString())
            Finally
                objNameValue = Nothing
            End Try
        End Set

    End Property


    ''' <summary>
    ''' Takes the 1-based position in the collection, not a parameter name; a position outside 1 to
    ''' Count throws.
    ''' </summary>
    Public ReadOnly Property GetValue(ByVal ParameterIndex As Integer) As Object
        ' * ----------------------------------------------------------------------
        ' * Get Methods for Commandline
        ' * ----------------------------------------------------------------------
        Get
            Return m_colCommandLineParameters.Item(ParameterIndex).Value
        End Get
    End Property

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Parses "/Name:Value" pairs separated by spaces into the collection. It returns True whenever
    ''' it finishes; any parse failure is thrown instead.
    ''' </summary>
    Private Function StreamIn(ByVal CommandLine As String) As Boolean

        ' * ----------------------------------------------------------------------
        ' * Return values from funtion
        ' * ----------------------------------------------------------------------  
        Dim blnCommandLineInitialized As Boolean
        blnCommandLineInitialized = False

        ' * ----------------------------------------------------------------------
        ' * Variables 
        ' * replace with the names the way you desire it
        ' * so the names match what is expected 
        ' * ----------------------------------------------------------------------
        CommandLine = CommandLine.Trim

        Try
            While CommandLine.Length > 0
                Dim objNameValue As New NameValue
                Dim foundIndex As Integer

                ' Everything up to and including the first "/" is dropped. With no "/" left,
                ' IndexOf gives -1 and Remove(0, 0) drops nothing, so the text is still read as a
                ' name.
                foundIndex = CommandLine.IndexOf("/")
                CommandLine = CommandLine.Remove(0, foundIndex + 1) ' + the delimiter

                ' *Assigned property
                foundIndex = CommandLine.IndexOf(":")
                ' The name is the text before the first ":"; a remaining token with no ":" gives
                ' an index of -1, and Substring throws.
                objNameValue.Name = CommandLine.Substring(0, foundIndex)
                CommandLine = CommandLine.Remove(0, foundIndex + 1)
                ' * Is same line just in case we iterate higher that one paramenter value
                Dim foundSpace As Int16
                ' A value ends at the first space, so values cannot hold spaces.
                ' "/FileName:huey.xml /Level:3" stores "huey.xml" and "3", both as strings.
                foundSpace = CommandLine.IndexOf(" ")
                ' A space at position 0, as after an empty value, gives an empty value and the
                ' following parameters are still read.
                If foundSpace >= 0 Then
                    objNameValue.Value = CommandLine.Substring(0, foundSpace)
                Else ' * >= 0
                    objNameValue.Value = CommandLine.Trim
                End If
                ' A repeated name, compared without case, makes Add throw because names are the
                ' keys.
                m_colCommandLineParameters.Add(objNameValue, objNameValue.Name)
                objNameValue = Nothing

                If foundSpace >= 0 Then
                    ' Skips the value and its one separating space; extra spaces are passed over
                    ' by the next IndexOf("/").
                    CommandLine = CommandLine.Remove(0, foundSpace + 1)
                Else ' * >= 0
                    CommandLine = ""
                End If
            End While
        Catch e As System.Exception
            Throw New System.Exception(e.ToString())
        End Try

        blnCommandLineInitialized = True

        Return blnCommandLineInitialized

    End Function
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Sets the initialization values of the commandline when it is first created
    ''' </summary>
    ''' <param name="CommandLine">The string that contains all the parameters that will be used
    ''' when the application is started.</param>
    ''' <remarks>
    ''' The string would look like this, and when used as
    ''' /FileName:huey.xml /Password:password1 /Level:3
    ''' </remarks>
    Public Sub New(ByVal CommandLine As String)

        ' * ----------------------------------------------------------------------------------
        ' * Manage the Commandline object from the arguments passed through it
        ' * ----------------------------------------------------------------------------------
        Try
            ' The collection must exist before StreamIn runs, since StreamIn adds to it.
            m_colCommandLineParameters = New Collection
            ' StreamIn either returns True or throws, so this branch is reached only if that
            ' changes.
            If Not StreamIn(CommandLine) Then
                ' * ----------------------------------------------------------------------------------
                ' * Commandline object was not successfully initialized
                ' * ----------------------------------------------------------------------------------
                Throw New System.Exception("Fatal Error: Could not stream in the commandline " & vbLf & vbCr & CommandLine)
            End If
        Catch e As System.Exception
            Throw New System.Exception(e.ToString())
        End Try

    End Sub
#End Region

End Class
#End Region

End Namespace
