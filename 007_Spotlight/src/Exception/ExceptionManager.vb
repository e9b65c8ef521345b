Option Explicit On
Option Strict On
Option Compare Binary

Imports Spotlight.Diagnostics

Namespace Exception
''' <summary>
''' Logs exceptions through the logger held in m_objExceptionLogger and can show message boxes; the
''' constructor must run first because it sets the logger's file name and, by default, its
''' destination.
''' </summary>
Public NotInheritable Class ExceptionManager

  Private m_objExceptionLogger As Spotlight.Diagnostics.Logger
  Private m_objAssembly As System.Reflection.Assembly

  Public Property ExceptionLogger() As Diagnostics.Logger
    Get
      Return m_objExceptionLogger
    End Get
    Set(ByVal Value As Diagnostics.Logger)

      ' Assigning Nothing does not clear the field; the logger from
      ' LoggerFunctions.InitializeLoggerReference is stored instead, which is how the
      ' constructor's optional logger gets its default.
      If Value Is Nothing Then
        m_objExceptionLogger = Diagnostics.LoggerFunctions.InitializeLoggerReference
      Else
        m_objExceptionLogger = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Writes the exception at one of three detail levels; a level that matches none of the cases
  ''' writes nothing.
  ''' </summary>
  Private Sub LogExceptionForProgrammers(ByVal SenderException As System.Exception, ByVal ExceptionLevel As ExceptionStackLevel)

    Dim ExceptionString As String
    Dim SPos As Int32

    ExceptionString = ""

    Try

      Select Case ExceptionLevel
        Case ExceptionStackLevel.Complete
          ExceptionLogger.DoLog(SenderException.ToString)
        Case ExceptionStackLevel.Intemediate
          '<This could b done a lot more elegantly than this but limited time> 
          'take out the system errors
          ExceptionString = SenderException.ToString
          ' Example: for "...\r\n   at System.A()\r\n   at My.B()", the match starts at the second
          ' leading space and the cut runs to the second space of the next frame, leaving "...\r\n
          ' at My.B()" with its indent intact.
          SPos = ExceptionString.IndexOf("  at System.")
          Do While SPos > 0
            Dim SPos2 As Int32
            ' Searching from SPos + 1 skips this frame's own "  at " so the next frame is found;
            ' with none left, the cut runs to the end. Any text between a System frame and the
            ' following frame, such as an inner-exception separator line, is cut with it.
            SPos2 = ExceptionString.IndexOf("  at ", SPos + 1)
            If SPos2 = -1 Then
              SPos2 = ExceptionString.Length
            End If
            ExceptionString = ExceptionString.Remove(SPos, SPos2 - SPos)
            SPos = ExceptionString.IndexOf("  at System.")
          Loop
          ExceptionLogger.DoLog(ExceptionString)
          '</This could b done a lot more elegantly than this but limited time>
        Case ExceptionStackLevel.Summary
          ' Summary keeps only the full type name and the message and drops the stack trace.
          ExceptionLogger.DoLog(SenderException.GetType.FullName & ": " & SenderException.Message)
      End Select
    Catch SystemException As System.Exception
      ' A failure while formatting or logging is logged here and the user sees a generic box; it
      ' is not rethrown to the caller.
      ExceptionLogger.DoLog(SystemException.ToString)
      MessageBox.Show("Unspecified system error", "Spotlight Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Public Sub HandleException(ByVal SenderException As System.Exception, _
                                Optional ByVal ExceptionLevel As ExceptionStackLevel = ExceptionStackLevel.Complete, _
                                Optional ByVal MsgBoxIcon As MessageBoxIcon = MessageBoxIcon.Information, _
                                Optional ByVal UserFriendlyMessage As String = "")

    Try
      LogExceptionForProgrammers(SenderException, ExceptionLevel)
      ' A Nothing, empty or all-space message means the exception is only logged and no box
      ' appears.
      If Not UserFriendlyMessage Is Nothing AndAlso UserFriendlyMessage.Trim.Length <> 0 Then
        MessageBox.Show(UserFriendlyMessage, "Spotlight Error", MessageBoxButtons.OK, MsgBoxIcon)
      End If
    Catch SystemException As System.Exception
      ExceptionLogger.DoLog(SystemException.ToString)
      MessageBox.Show("Unspecified system error", "Spotlight Error", MessageBoxButtons.OK, MsgBoxIcon)
    End Try

  End Sub

  ' Use this overload if you prefer inserting the text into the system to display.
  Public Sub HandleException(ByVal MsgBoxIcon As MessageBoxIcon, ByVal SenderException As System.Exception, _
                                               ByVal ErrorMessagesResourceFilename As String, ByVal NameInResource As String, _
                                              Optional ByVal ExceptionLevel As ExceptionStackLevel = ExceptionStackLevel.Complete)

    Dim ErrorMessage As String = ""

    Try
      LogExceptionForProgrammers(SenderException, ExceptionLevel)
      ' This overload always shows a box. A blank resource name, or a resource entry that is
      ' missing, not a string or blank, falls back to the generic text.
      If NameInResource.Trim.Length > 0 Then
        ErrorMessage = Resources.ResourceMananger.GetString(ErrorMessagesResourceFilename, NameInResource)
        If ErrorMessage Is Nothing OrElse ErrorMessage.Trim.Length = 0 Then
          ErrorMessage = "Unspecified system error"
        End If
      Else
        ErrorMessage = "Unspecified system error"
      End If

      MessageBox.Show(ErrorMessage, "Spotlight Error", MessageBoxButtons.OK, MsgBoxIcon)
    Catch SystemException As System.Exception
      ' Errors from reading the resource file arrive here already wrapped by ResourceMananger;
      ' they are logged before the generic box is shown.
      ExceptionLogger.DoLog(SystemException.ToString)
      MessageBox.Show("Unspecified system error", "Spotlight Error", MessageBoxButtons.OK, MsgBoxIcon)
    End Try

  End Sub

  Public Sub New(ByVal SenderAssembly As System.Reflection.Assembly, Optional ByVal SenderLogger As Spotlight.Diagnostics.Logger = Nothing, Optional ByVal LogFilename As String = "")

    ' This goes through the property setter, so an omitted logger is replaced by the default one
    ' before Destination and Filename are set below.
    ExceptionLogger = SenderLogger

    ' Only when no file name is given does the logger get a name derived from SenderAssembly and
    ' its destination switched to Window. A supplied name leaves the destination as the logger had
    ' it, and Filename is set in both cases.
    If LogFilename.Trim.Length = 0 Then
      LogFilename = LoggerFunctions.GetDefaultTraceLogFileName(SenderAssembly)
      'UPGRADE_TODO: Warning!!! There are separate setter getter in .NET for 'ExceptionLogger'. Click for more: 'ms-help://MS.VSCC.7.1033/dv_commoner/local/redirect.htm?keyword="71A986EB-B478-4F41-B09F-A361DC1E9BBD"'
      ExceptionLogger.Destination = Diagnostics.LogDestinationTypes.Window
    End If
    'UPGRADE_TODO: Warning!!! There are separate setter getter in .NET for 'ExceptionLogger'. Click for more: 'ms-help://MS.VSCC.7.1033/dv_commoner/local/redirect.htm?keyword="71A986EB-B478-4F41-B09F-A361DC1E9BBD"'
    ExceptionLogger.Filename = LogFilename

  End Sub

End Class
End Namespace
