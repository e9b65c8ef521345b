Option Explicit On 

Imports System.Reflection
Imports System.Diagnostics

'Import REgistry 
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryKey

Namespace Diagnostics
    ''' <summary>
    ''' Shared helpers for writing to the Windows event log, raising trace and error notifications,
    ''' naming the default log file and counting Logger references.
    ''' </summary>
    Public NotInheritable Class LoggerFunctions

#Region "Constructor"

        Public Sub New()


        End Sub

#End Region

#Region "Shared Methods"
        ''' <summary>
        ''' Logs an event that can be viewed in the Windows Events Viewer
        ''' </summary>
        ''' <param name="SenderAssembly">The assembly that is invoking this method</param>
        ''' <param name="Message">The Message that will be written to the Event Log</param>
        ''' <param name="EventType">The type of event that will be logged</param>
        ''' <param name="EventID">An ID to associate with this event in case there is a need to filter for it</param>
        ''' <remarks>
        ''' The logger function logs the object Message to the Windows System Event Log that can
        ''' be viewed using the Windows Management Console
        ''' </remarks>
        Public Overloads Shared Sub LogWindowsSystemsEvent(ByVal SenderAssembly As Assembly, _
                                                             ByVal Message As String, _
                                                             ByVal EventType As EventLogEntryType, _
                                                             ByVal EventID As Integer
                                                             )
            
            Dim Key As RegistryKey
            ' The first write creates the "Spotlight" log key under the HKLM event log services
            ' key; opening that key writable needs write access to HKLM.
            If Not System.Diagnostics.EventLog.Exists("Spotlight") Then
                Key = LocalMachine
                Key = Key.OpenSubKey("System\CurrentControlSet\Services\Eventlog", True)
                Dim EventlogKey As RegistryKey = Key
                Key = Key.CreateSubKey("Spotlight")
                EventlogKey.Close()
                ' * ----------------------------------------------------------------------
                ' * Something pooped the reg out
                ' * ----------------------------------------------------------------------
                Key.SetValue("Sources", "REG_MULTI_SZ")
                Key.Close()
            End If

            Dim myEventLog As New System.Diagnostics.EventLog("Spotlight")

            ' The source name is the assembly's simple name, with no extension. A source that does
            ' not exist yet is registered under the "Spotlight" log.
            If Not System.Diagnostics.EventLog.SourceExists(SenderAssembly.GetName().Name) Then
                System.Diagnostics.EventLog.CreateEventSource(SenderAssembly.GetName().Name, "Spotlight")
            End If
            myEventLog.Source = SenderAssembly.GetName().Name

            ' The event ID lets entries be filtered in the event viewer; the event type sets the
            ' entry's severity.
            myEventLog.WriteEntry(Message, EventType, EventID)

            ' * ----------------------------------------------------------------------
            ' * Clean up
            ' * ----------------------------------------------------------------------
            myEventLog.Dispose()
            myEventLog = Nothing

        End Sub
        ''' <summary>
        ''' Logs an event that can be viewed in the Windows Events Viewer
        ''' </summary>
        ''' <param name="SenderAssemblyName">The assembly name that is invoking this method (without .exe or .dll)</param>
        ''' <param name="Message">The Message that will be written to the Event Log</param>
        ''' <param name="EventType">The type of event that will be logged</param>
        ''' <param name="EventID">An ID to associate with this event in case there is a need to filter for it</param>
        ''' <remarks>
        ''' The logger function logs the object Message to the Windows System Event Log that can
        ''' be viewed using the Windows Management Console
        ''' </remarks>
        Public Overloads Shared Sub LogWindowsSystemsEvent(ByVal SenderAssemblyName As String, _
                                                           ByVal Message As String, _
                                                           ByVal EventType As EventLogEntryType, _
                                                           ByVal EventID As Integer
                                                           )

            Dim Key As RegistryKey
            ' Same steps as the Assembly overload, except that no "Sources" value is written to
            ' the new key.
            If Not System.Diagnostics.EventLog.Exists("Spotlight") Then
                Key = LocalMachine
                Key = Key.OpenSubKey("System\CurrentControlSet\Services\Eventlog", True)
                Dim EventlogKey As RegistryKey = Key
                Key = Key.CreateSubKey("Spotlight")
                EventlogKey.Close()
                Key.Close()
            End If

            Dim myEventLog As New System.Diagnostics.EventLog("Spotlight")

            ' The caller's name is used unchanged as the source, so it must match earlier writes
            ' to reach the same source.
            If Not System.Diagnostics.EventLog.SourceExists(SenderAssemblyName) Then
                System.Diagnostics.EventLog.CreateEventSource(SenderAssemblyName, "Spotlight")
            End If
            myEventLog.Source = SenderAssemblyName

            myEventLog.WriteEntry(Message, EventType, EventID)

            ' * ----------------------------------------------------------------------
            ' * Clean up
            ' * ----------------------------------------------------------------------
            myEventLog.Dispose()
            myEventLog = Nothing

        End Sub
        Public Overloads Shared Sub TraceLog(ByVal Sender As Object, ByVal LogTraceMessage As String)
            ' Sender is late-bound. It must expose LogTrace, convertible to Boolean, and
            ' EventModel with CallEvent, or this fails at run time. The notification is raised
            ' only while LogTrace is True.
            If CType(Sender.LogTrace, Boolean) Then
                ' * ----------------------------------------------------------------------
                ' * Create a NotificationEvent to controllers
                ' * allowing the Message to be trace logged by a Logger Object
                ' * ----------------------------------------------------------------------
                Sender.EventModel.CallEvent(Spotlight.EventModel.Enums.Events.LogTrace, Sender, LogTraceMessage)
                ' * ----------------------------------------------------------------------
            End If
        End Sub

        ''' <summary>
        ''' Unlike TraceLog, the error notification is raised without checking any flag; Sender
        ''' needs the same EventModel member.
        ''' </summary>
        Public Overloads Shared Sub ErrorLog(ByVal Sender As Object, ByVal LogErrorMessage As String)
            ' * ----------------------------------------------------------------------
            ' * Create a NotificationEvent to controllers
            ' * allowing the Message to be Error logged by a Logger Object
            ' * ----------------------------------------------------------------------
            Sender.EventModel.CallEvent(Spotlight.EventModel.Enums.Events.LogError, Sender, LogErrorMessage)
            ' * ----------------------------------------------------------------------
        End Sub

        Public Shared Function GetDefaultTraceLogFileName(ByVal Sender As Assembly) As String

            ' * ----------------------------------------------------------------------
            ' * Variables
            ' * ----------------------------------------------------------------------
            Dim strFileName As String = ""
            Dim strCodeBaseFileName As String = ""

            ' * ----------------------------------------------------------------------
            ' * Function result
            ' * ----------------------------------------------------------------------
            Dim strResult As String = ""

            Dim objAssemblyName As AssemblyName

            Try
                objAssemblyName = Sender.GetName

                strCodeBaseFileName = objAssemblyName.CodeBase & ".log"
                ' GetDirectoryName turns the URI separators into backslashes, leaving a "file:\"
                ' prefix that is stripped next (under Mono the slashes stay and the prefix is "file:").
                strFileName = System.IO.Path.GetDirectoryName(strCodeBaseFileName)

                ' * ----------------------------------------------------------------------
                ' * Replace the file:\ part of the Directory structure name
                ' * ----------------------------------------------------------------------
                strFileName = strFileName.Replace("file:\", "").Replace("file:", "")

                strFileName = strFileName & "\" & System.IO.Path.GetFileName(strCodeBaseFileName)

            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            Finally
                objAssemblyName = Nothing
            End Try

            ' * ----------------------------------------------------------------------
            ' * Set the return value
            ' * ----------------------------------------------------------------------
            strResult = strFileName

            Return strResult

        End Function

        ''' <summary>
        ''' Sets the reference to a Logger and set its Reference count
        ''' </summary>
        ''' <returns>A Logger object to the calling application</returns>
        ''' <remarks>
        ''' Each caller will increase the Logger's reference by 1. The Logger object's 
        ''' reference count should be decremented when the user no longer needs a refrence
        ''' to the object
        ''' </remarks>
        Public Shared Function InitializeLoggerReference() As Logger

            Dim objLogger As Logger

            Try
                ' Each call makes a new LoggerMonitor, but GetLogger hands back the one shared
                ' Logger, so every caller gets the same object and its Instance count rises by
                ' one.
                Dim objLoggerMonitor As LoggerMonitor
                objLoggerMonitor = New LoggerMonitor
                ' * ----------------------------------------------------------------------
                ' * Using the LoggerMonitor get the loggers reference
                ' * ----------------------------------------------------------------------
                objLogger = objLoggerMonitor.GetLogger
                ' * ----------------------------------------------------------------------
                ' * Let go of the loggerMonitor
                ' * ----------------------------------------------------------------------
                objLoggerMonitor = Nothing
                ' * ----------------------------------------------------------------------
            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            End Try

            Return objLogger

        End Function

        ''' <summary>
        ''' This only lowers the count and clears the caller's variable; it does not release the
        ''' shared Logger, even at a count of zero.
        ''' </summary>
        Public Overloads Shared Sub DisposeLogger(ByRef LoggerToDispose As Logger)

            ' * ----------------------------------------------------------------------
            ' * Remove the Loggger
            ' * ----------------------------------------------------------------------
            LoggerToDispose.Instance = LoggerToDispose.Instance - 1

            ' ByRef, so the caller's own variable becomes Nothing.
            LoggerToDispose = Nothing

        End Sub

#End Region


    End Class
End Namespace
