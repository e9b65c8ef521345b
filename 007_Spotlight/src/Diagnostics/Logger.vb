Option Explicit On 

Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection

Namespace Diagnostics
    ''' <summary>
    ''' Formats each message with a local timestamp and sends it to every destination whose flag is
    ''' set in m_intDisplayMode. Flags combine with Or and are tested with And.
    ''' </summary>
    Public NotInheritable Class Logger
        ' *----------------------------------------------------------------------
        ' * 7/11/2003 - Added the Message deisplay mode 3, no longer supporting
        ' *  a boolean value for Display Mode Changed from Boolean to Int
        ' *----------------------------------------------------------------------


#Region " Properties "
        ' /// <summary>
        ' /// Thu Aug 14 11:29:32 GMT-07:00 2003
        ' /// Create default instance of an event log.  This should only happen once
        ' /// for an app.
        ' /// </summary>
        Private WithEvents m_objEventLog As Spotlight.EventLog.frmEventLog = Nothing
        ''' <summary>
        ''' Reference count changed by LoggerMonitor.GetLogger and LoggerFunctions.DisposeLogger;
        ''' nothing in this class reads it.
        ''' </summary>
        Private m_intInstance As Integer
        ''' <summary>
        ''' Holds the LogDestinationTypes flags as an Int16.
        ''' </summary>
        Private m_intDisplayMode As Int16            ' * Where the Message should be sent
        ' * 7/11/2003 - Added the Message deisplay mode  3    
        Private m_strFileName As String
        Private m_strMessage As String
        Private m_strHeader As String

        ' * flag to count the number of times the same Message is sent again
        ' * each object references the logger to use
        Private m_strLastMessageLogged As String = ""
        ''' <summary>
        ''' Works together with m_strLastMessageLogged so that DoLog(Sender, LogMessage) lets only
        ''' one sender log the same text in a row.
        ''' </summary>
        Private m_objLastObjectThatLoggedMessage As Object = Nothing

        Public Property Instance() As Integer
            Get
                Return m_intInstance
            End Get
            Set(ByVal Value As Integer)
                m_intInstance = Value
            End Set
        End Property

        ' * ----------------------------------------------------------------------
        ' * 7/11/2003 - Added the Message deisplay mode ,3, no longer supporting
        ' *  a boolean value for Display Mode Changed from Boolean to Int
        ' * ----------------------------------------------------------------------
        Public Property Destination() As LogDestinationTypes
            Get
                Return CType(m_intDisplayMode, LogDestinationTypes)
            End Get
            Set(ByVal Value As LogDestinationTypes)
                ' The enum passes through its numeric text and back, so the stored value is the
                ' numeric flag combination.
                m_intDisplayMode = CType(Val(CStr(Value)), Int16)
            End Set
        End Property

        ' * ----------------------------------------------------------------------
        ' * 7/11/2003 - Added the Message deisplay mode ,3, no longer supporting
        ' *  a boolean value for Display Mode Changed from Boolean to Int
        ' * 9/12/2003 
        ' *Created the destinationint for windows service 
        ' * ----------------------------------------------------------------------
        Public Property DestinationInt() As Integer
            Get
                ' The same flags as Destination, exposed as a plain Integer.
                DestinationInt = CType(m_intDisplayMode, LogDestinationTypes)
            End Get
            Set(ByVal Value As Integer)
                m_intDisplayMode = CType(Val(CStr(Value)), Int16)
            End Set
        End Property

        Public Property Filename() As String
            Get
                Return m_strFileName
            End Get
            Set(ByVal Value As String)
                m_strFileName = Value
            End Set
        End Property

        Public WriteOnly Property Header() As String
            Set(ByVal Value As String)
                ' The Visual Basic Trim returns "" for Nothing, so m_strHeader is never Nothing.
                m_strHeader = Trim(Value)
            End Set
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return m_strMessage
            End Get
        End Property

#End Region ' Properties

#Region " Methods "
        ''' <summary>
        ''' Repeat suppression: the first sender of a given text owns it. If A logs "x", B logging
        ''' "x" next is skipped, and A logging "x" again is written. Any new text is written and
        ''' taken over by its sender.
        ''' </summary>
        Public Overloads Sub DoLog(ByVal Sender As Object, ByVal LogMessage As String)
            ' A different text, compared with case, clears the owner so it is written below.
            If String.Compare(LogMessage, m_strLastMessageLogged) <> 0 Then
                m_objLastObjectThatLoggedMessage = Nothing
            End If
            ' * ----------------------------------------------------------------------
            ' * Log the object Message once only 
            ' * ----------------------------------------------------------------------
            If m_objLastObjectThatLoggedMessage Is Nothing Then
                ' * ----------------------------------------------------------------------
                ' * Only log the object once 
                ' * ----------------------------------------------------------------------
                m_objLastObjectThatLoggedMessage = Sender
                m_strLastMessageLogged = LogMessage
                DoLog(LogMessage)
            Else
                ' * ----------------------------------------------------------------------
                ' * Reset the logged object if it logs itself again 
                ' * ----------------------------------------------------------------------
                If m_objLastObjectThatLoggedMessage Is Sender Then
                    ' The owner is matched by reference, not by value.
                    DoLog(LogMessage)
                End If
                ' * ----------------------------------------------------------------------
            End If
        End Sub
        Public Overloads Sub DoLog(ByVal LogMessage As String)

            ' * ----------------------------------------------------------------------
            ' * Variables
            ' * ----------------------------------------------------------------------
            Dim systemTimeAPI As SYSTEMTIME

            Try
                ' * ----------------------------------------------------------------------
                ' * Get the local time to log in Milliseconds
                ' * ----------------------------------------------------------------------
                GetLocalTime(systemTimeAPI)


                ' * ----------------------------------------------------------------------
                ' * Format the Time Stamp string to log in Milliseconds
                ' * ----------------------------------------------------------------------
                m_strMessage = SystemTimeFormat(systemTimeAPI) & ">> " & LogMessage

                ' * ----------------------------------------------------------------------
                ' * Log the Message as Specified by Destination flags
                ' * ----------------------------------------------------------------------

                ' * ----------------------------------------------------------------------
                ' * 7/10/2003 - Implemented MSgBox log mode
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.Display) = CType(LogDestinationTypes.Display, Int16) Then
                    ' m_strHeader cannot be Nothing here, since the constructor and Header both
                    ' set it through Trim.
                    If m_strHeader.Trim = "" Then
                        ' The default caption stays for later messages too.
                        m_strHeader = "Message"
                    End If
                    ' MessageBox.Show blocks until the user closes it, so the destinations below
                    ' wait for it.
                    MessageBox.Show(m_strMessage, m_strHeader, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.Log) = CType(LogDestinationTypes.Log, Int16) Then
                    ' * ----------------------------------------------------------------------
                    ' * 7/11/2003 - Implemented log to File from a 
                    ' * Message path check of each Message Logged
                    ' * 7/10/2003 - Implemented Log to File for Logger
                    ' * ----------------------------------------------------------------------
                    LogToFile()
                    ' * ----------------------------------------------------------------------
                End If

                ' * ----------------------------------------------------------------------
                ' * 7/10/2003 - Implemented Console log option for Logging
                ' * 7/11/2003 - Changed for log to Console
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.Debugger) = CType(LogDestinationTypes.Debugger, Int16) Then
                    ' Debug.WriteLine goes to the debug listeners, not the console. It is compiled
                    ' in only when this library is built with DEBUG defined.
                    Debug.WriteLine(m_strMessage)
                End If
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.Window) = CType(LogDestinationTypes.Window, Int16) Then
                    ' * ----------------------------------------------------------------------
                    ' * Check if the singleton instance exists and if not create it
                    ' * ----------------------------------------------------------------------
                    If m_objEventLog Is Nothing Then
                        ' The viewer window is created on first use and reused. Its Closed handler
                        ' clears the field, so a message after closing opens a new window.
                        m_objEventLog = New Spotlight.EventLog.frmEventLog
                        m_objEventLog.Initialize()
                    End If
                    ' * ----------------------------------------------------------------------
                    ' * Thu Aug 14 11:27:39 GMT-07:00 2003 Changed to use the event log
                    ' * ----------------------------------------------------------------------
                    Me.m_objEventLog.DisplayEvent(Me.m_strMessage)
                    ' * ----------------------------------------------------------------------
                End If


                ' * ----------------------------------------------------------------------
                ' * 7/17/2003 - Implemented Windows System Event Logging
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.SystemEventLog) = CType(LogDestinationTypes.SystemEventLog, Int16) Then
                    ' Entries from this path are always logged as Error with ID 0 under the entry
                    ' assembly's name. GetEntryAssembly returns Nothing when there is no managed
                    ' entry point, and the write then fails.
                    LoggerFunctions.LogWindowsSystemsEvent _
                               (System.Reflection.Assembly.GetEntryAssembly, _
                               Me.m_strMessage, _
                               EventLogEntryType.Error, _
                               0
                               )
                End If
                ' * ----------------------------------------------------------------------
            Catch e As System.Exception
                ' Destinations run in this order: message box, file, debug output, viewer, event
                ' log. A failure at one skips the rest and is rethrown as a plain
                ' System.Exception.
                Throw New System.Exception(e.ToString)
            End Try

        End Sub


        ''' <summary>
        ''' Writes only to the Windows event log, and only when that flag is set. All other
        ''' destination flags are ignored, though Message is still updated.
        ''' </summary>
        Public Overloads Sub DoLog(ByVal SenderAssembly As Assembly, _
                                ByVal LogMessage As String, _
                                ByVal EventType As EventLogEntryType, _
                                ByVal EventID As Integer
                                )
            ' * ----------------------------------------------------------------------
            ' * Variables
            ' * ----------------------------------------------------------------------
            Dim systemTimeAPI As SYSTEMTIME

            Try

                ' * ----------------------------------------------------------------------
                ' * Get the local time to log in Milliseconds
                ' * ----------------------------------------------------------------------
                GetLocalTime(systemTimeAPI)

                ' * ----------------------------------------------------------------------
                ' * Format the Time Stamp string to log in Milliseconds
                ' * ----------------------------------------------------------------------
                m_strMessage = SystemTimeFormat(systemTimeAPI) & ">> " & LogMessage

                ' * ----------------------------------------------------------------------
                ' * 7/17/2003 - Implemented Windows System Event Logging
                ' * ----------------------------------------------------------------------
                If (m_intDisplayMode And LogDestinationTypes.SystemEventLog) = CType(LogDestinationTypes.SystemEventLog, Int16) Then
                    LoggerFunctions.LogWindowsSystemsEvent _
                             (SenderAssembly, _
                             Me.m_strMessage, _
                             EventType, _
                             EventID
                             )
                End If
                ' * ----------------------------------------------------------------------
            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            End Try

        End Sub


        Private Sub LogToFile()

            ' Append mode creates the file if it does not exist; a relative Filename resolves
            ' against the current directory.
            Dim SP As New StreamWriter(Me.Filename, True)

            ' Writes the last formatted message, so DoLog must set m_strMessage before calling
            ' this.
            SP.WriteLine(Me.Message)
            SP.Close()

        End Sub

        ''' <summary>
        ''' Defaults are debug output only, an empty header and the file "logger.log".
        ''' </summary>
        Public Sub New()

            Me.m_intDisplayMode = LogDestinationTypes.Debugger
            Me.m_strMessage = ""
            Me.m_strHeader = ""

            ' Concatenating onto the unset field treats Nothing as "", so the name is exactly
            ' "logger.log".
            Me.m_strFileName += "logger.log"

        End Sub

#End Region ' Methods

#Region "Private functions"

        ''' <summary>
        ''' Produces "yyyy/MM/dd HH:mm:ss.fff" with zero padding. For example, hour 9, minute 5,
        ''' second 3 and 7 ms end the stamp with "09:05:03.007".
        ''' </summary>
        Private Function SystemTimeFormat(ByVal APITime As SYSTEMTIME) As String

            ' * ----------------------------------------------------------------------
            ' * Return format of the Function 
            ' * ----------------------------------------------------------------------
            Dim strTimeFormat As String
            ' * ----------------------------------------------------------------------
            ' * 
            ' * Format of date is year/month/day of month Hour:minutes:seconds.milliseconds
            ' * 
            ' * ----------------------------------------------------------------------

            With APITime
                strTimeFormat = Format(.wYear, "0000") & "/"
                strTimeFormat = strTimeFormat & Format(.wMonth, "00") & "/"
                strTimeFormat = strTimeFormat & Format(.wDay, "00") & " "

                strTimeFormat = strTimeFormat & Format(.wHour, "00") & ":"
                strTimeFormat = strTimeFormat & Format(.wMinute, "00") & ":"
                strTimeFormat = strTimeFormat & Format(.wSecond, "00") & "."
                strTimeFormat = strTimeFormat & Format(.wMilliseconds, "000")

            End With

            Return strTimeFormat

        End Function


        ''' <summary>
        ''' Clearing the field lets the next TestWindow message create a new window instead of using
        ''' a closed one.
        ''' </summary>
        Private Sub m_objEventLog_Closed(sender As Object, e As System.EventArgs) _
            Handles m_objEventLog.Closed

            m_objEventLog = Nothing

        End Sub

#End Region

    End Class
End Namespace
