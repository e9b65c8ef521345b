Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Windows.Forms
Imports System.Xml
Imports Spotlight.Configuration
Imports Spotlight.Diagnostics
Imports Spotlight.EventModel
Imports Spotlight.Resources
Imports Spotlight.Security

''' <summary>
''' Does a caller's part for the Spotlight library: it is the controller that hands the library's
''' trace notifications to the shared Logger, and it runs one job per command:
'''   log FILE SENDER:TEXT...      log to FILE and to the event log, each text from the named sender
'''   window TEXT...               show the texts in the event viewer window (needs a display)
'''   resources FILE               write FILE with texts, an icon and a bitmap, and read them back
'''   error LOGFILE RESOURCES NAME handle an exception: log it, show the text NAME of RESOURCES
'''   args /Name:Value...          parse a command line
'''   config                       read SpotlightExample.exe.custom.config
'''   remote TEXT                  serve Echo on the configured host and port, and call it
'''   crypt TEXT KEY IV            encrypt and decrypt TEXT both ways
'''   age BIRTHDATE [DATE]         age at next birthday, and years from BIRTHDATE to DATE (today)
''' </summary>
Public Module Program

    ''' <summary>A part of the caller: TraceLog reads LogTrace and EventModel from its sender.</summary>
    Public Class Component
        Public LogTrace As Boolean = True
        Public ReadOnly EventModel As Spotlight.EventModel.EventModel = EventModelFunctions.InitializeReferenceToEventModel()
    End Class

    ''' <summary>The object that the remoting example serves.</summary>
    Public Class Echo
        Inherits MarshalByRefObject
        Public Function Reply(ByVal Text As String) As String
            Return "echo: " & Text
        End Function
    End Class

    Private m_objLogger As Logger

    ''' <summary>Sends the library's trace notifications to the shared Logger.</summary>
    Public Function StartLogging(ByVal Filename As String, ByVal Destination As LogDestinationTypes) As Logger
        ' Windows has this key; LoggerFunctions opens it to make the "Spotlight" event log.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("System\CurrentControlSet\Services\Eventlog").Close()
        m_objLogger = LoggerFunctions.InitializeLoggerReference()
        m_objLogger.Filename = Filename
        m_objLogger.Destination = Destination
        RemoveHandler EventModelFunctions.InitializeReferenceToEventModel().NotificationEvent, AddressOf Notified
        AddHandler EventModelFunctions.InitializeReferenceToEventModel().NotificationEvent, AddressOf Notified
        Return m_objLogger
    End Function

    Private Sub Notified(ByVal Sender As Object, ByVal e As EventModelEventArgs)
        m_objLogger.DoLog(Sender, e.Message)
    End Sub

    ''' <summary>The remoting settings of SpotlightExample.exe.custom.config.</summary>
    Public Function RemotingSetting() As XmlElement
        Return ConfigFileReader.GetConfigFileAsXMLDocument(GetType(Program).Assembly).SelectSingleNode("configuration/remoting")
    End Function

    ''' <summary>Registers the server channel, serves Echo and calls it through the channel.</summary>
    Public Function ServeAndCall(ByVal Host As String, ByVal Port As Integer, ByVal Text As String) As String
        Dim objChannel As Channels.Http.HttpChannel = Spotlight.Remoting.Remoting.InitializeServerChannel(Port)
        ChannelServices.RegisterChannel(objChannel, False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(Echo), "Echo", WellKnownObjectMode.Singleton)
        ' Port 0 lets the channel take a free port; the URL it serves names the port taken.
        Port = New Uri(objChannel.GetUrlsForUri("Echo")(0)).Port
        Dim objEcho As Echo = CType(Activator.GetObject(GetType(Echo), "http://" & Host & ":" & Port & "/Echo"), Echo)
        Return objEcho.Reply(Text)
    End Function

    ''' <summary>The caller's resources: the texts it shows, an icon and a bitmap.</summary>
    Public Sub WriteResources(ByVal Filename As String)
        Using objWriter As New ResourceWriter(Filename)
            objWriter.AddResource("Greeting", "Hello from the resources")
            objWriter.AddResource("NotFound", "The client could not be found.")
            objWriter.AddResource("Icon", SystemIcons.Information)
            objWriter.AddResource("Bitmap", New Bitmap(24, 16))
        End Using
    End Sub

    Public Function Main(ByVal args() As String) As Integer
        Dim strCommand As String = If(args.Length > 0, args(0), "")
        Select Case strCommand
            Case "log"
                StartLogging(args(1), LogDestinationTypes.Log Or LogDestinationTypes.SystemEventLog)
                Dim colSenders As New Dictionary(Of String, Component)
                For Each strItem As String In args.Skip(2)
                    Dim strParts() As String = strItem.Split(New Char() {":"c}, 2)
                    If Not colSenders.ContainsKey(strParts(0)) Then colSenders(strParts(0)) = New Component
                    LoggerFunctions.TraceLog(colSenders(strParts(0)), strParts(1))
                Next
                Console.Write(File.ReadAllText(args(1)))
                For Each objEntry As EventLogEntry In New EventLog("Spotlight").Entries
                    Console.WriteLine("event log, " & objEntry.Source & ": " & objEntry.Message)
                Next
            Case "window"
                StartLogging("", LogDestinationTypes.Window)
                Dim objSender As New Component
                For Each strText As String In args.Skip(1)
                    LoggerFunctions.TraceLog(objSender, strText)
                Next
                Application.Run(Application.OpenForms(0))
            Case "resources"
                WriteResources(args(1))
                Console.WriteLine(ResourceMananger.GetString(args(1), "Greeting"))
                Dim objBitmap As Bitmap = ResourceMananger.GetBitmap(args(1), "Icon")
                Dim objIcon As Icon = ResourceMananger.GetIcon(args(1), "Bitmap")
                Console.WriteLine("icon as bitmap " & objBitmap.Width & "x" & objBitmap.Height & ", bitmap as icon " & objIcon.Width & "x" & objIcon.Height)
            Case "error"
                Dim objManager As New Spotlight.Exception.ExceptionManager(GetType(Program).Assembly, StartLogging(args(1), LogDestinationTypes.Log), args(1))
                objManager.HandleException(MessageBoxIcon.Error, New FileNotFoundException("no client file"), args(2), args(3), Spotlight.Exception.ExceptionStackLevel.Summary)
                Console.Write(File.ReadAllText(args(1)))
            Case "args"
                Console.WriteLine(New Spotlight.Environment.CommandLine(String.Join(" ", args.Skip(1))).StreamOut())
            Case "config"
                Console.WriteLine(ConfigFileReader.GetConfigFileAsXMLDocument(GetType(Program).Assembly).DocumentElement.OuterXml)
            Case "remote"
                Console.WriteLine(ServeAndCall(RemotingSetting().GetAttribute("host"), CInt(RemotingSetting().GetAttribute("port")), args(1)))
            Case "crypt"
                Dim strRC4 As String = CryptUtilities.EncryptString(args(1), args(2))
                Dim strAES As String = CryptUtilities.EncryptString(args(1), args(2), args(3))
                Console.WriteLine("RC4 " & strRC4 & " -> " & CryptUtilities.DecryptString(strRC4, args(2)))
                Console.WriteLine("Rijndael " & strAES & " -> " & CryptUtilities.DecryptString(strAES, args(2), args(3)))
            Case "age"
                Dim dtmBirth As Date = Date.Parse(args(1), CultureInfo.InvariantCulture)
                Dim dtmEnd As Date = If(args.Length > 2, Date.Parse(args(2), CultureInfo.InvariantCulture), Date.Today)
                Console.WriteLine("age at next birthday " & Spotlight.SLDate.GetAgeAtNextBirthday(dtmBirth))
                Console.WriteLine("years to " & dtmEnd.ToString("yyyy-MM-dd") & ": " & Spotlight.SLDate.GetYearsDifference(dtmBirth, dtmEnd, True) & " whole, " & Spotlight.SLDate.GetYearsDifference(dtmBirth, dtmEnd, False) & " begun")
            Case Else
                Console.Error.WriteLine("usage: SpotlightExample log|window|resources|error|args|config|remote|crypt|age ... (see Program.vb)")
                Return 2
        End Select
        Return 0
    End Function

End Module
