Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Spotlight.Configuration
Imports Spotlight.Diagnostics
Imports Spotlight.Environment
Imports Spotlight.EventLog
Imports Spotlight.Exception
Imports Spotlight.Resources
Imports Spotlight.Security
Imports SpotlightExample
Imports Xunit

' The jobs share one Logger, one event model and the windows of one thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Files for one test run, and the answer to the modal windows that the jobs open.</summary>
Friend Module Helpers
    ''' <summary>
    ''' Made once, when the module is first used: a GUID-named folder under spotlight-tests in the
    ''' temp path, holding this run's files.
    ''' </summary>
    Private ReadOnly m_strFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "spotlight-tests", Guid.NewGuid().ToString("N"))).FullName

    Public Function TempPath(ByVal Name As String) As String
        Return Path.Combine(m_strFolder, Name)
    End Function

    ''' <summary>
    ''' Runs Action, which opens a modal window, and answers that window with its accept button or
    ''' by closing it. Returns the window's caption and, for a message box, "|" and its text.
    ''' </summary>
    Public Function Answer(ByVal Action As Action) As String
        Dim strSeen As String = Nothing
        ' A Windows Forms Timer ticks from the UI thread's message loop, and a modal window runs
        ' its own loop, so ticks keep coming while Action waits inside the dialog.
        Dim objTimer As New Timer With {.Interval = 100}
        AddHandler objTimer.Tick, Sub()
                                      ' OpenForms is copied to a list first because closing a form
                                      ' changes the collection while it is being walked.
                                      For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If objForm.Modal Then
                                              ' The timer stops before answering, so a later tick
                                              ' does not answer another window.
                                              objTimer.Stop()
                                              ' A form with a private msgbox_text field is taken
                                              ' as a message box, and its text is read by
                                              ' reflection.
                                              Dim objText As FieldInfo = objForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                              strSeen = objForm.Text & If(objText Is Nothing, "", "|" & CStr(objText.GetValue(objForm)))
                                              If objForm.AcceptButton IsNot Nothing Then objForm.AcceptButton.PerformClick() Else objForm.Close()
                                          End If
                                      Next
                                  End Sub
        objTimer.Start()
        Try
            Action()
        Finally
            ' Disposed in Finally, so the timer stops even when Action throws; if no modal window
            ' was seen, Nothing is returned.
            objTimer.Dispose()
        End Try
        Return strSeen
    End Function

    Public Function Logged(ByVal Filename As String) As String()
        ' Keeps the text after the first ">> ", so a time-stamped line ending ">> s26 saved" gives
        ' "s26 saved"; a line without it gives IndexOf -1 plus 3, that is, all but its first two
        ' characters.
        Return File.ReadAllLines(Filename).Select(Function(strLine) strLine.Substring(strLine.IndexOf(">> ") + 3)).ToArray()
    End Function
End Module

Public Class JobTests

    <Fact>
    Public Sub LogsToFileViewerAndEventLogOncePerSender()
        ' Points the system event log at a folder under the run folder through MONO_EVENTLOG_TYPE,
        ' so its entries can be read back below.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & TempPath("events"))
        Dim strFile As String = TempPath("s26.log")
        Program.StartLogging(strFile, LogDestinationTypes.Log Or LogDestinationTypes.Window Or LogDestinationTypes.SystemEventLog)
        Dim objA As New Program.Component, objB As New Program.Component
        ' Five messages from two senders, of which only three lines are expected in the log.
        LoggerFunctions.TraceLog(objA, "s26 saved")
        LoggerFunctions.TraceLog(objB, "s26 saved")
        LoggerFunctions.TraceLog(objA, "s26 saved")
        LoggerFunctions.TraceLog(objB, "s26 done")
        LoggerFunctions.TraceLog(objA, "s26 done")

        Dim strLines() As String = File.ReadAllLines(strFile)
        Assert.Equal({"s26 saved", "s26 saved", "s26 done"}, Logged(strFile))
        ' Each file line starts with a time stamp to the millisecond, followed by ">> ".
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d\.\d{3}>> s26 saved$", strLines(0))
        ' The Window destination opens a single event log window whose first control holds the
        ' same lines as the file; closing it leaves no window for later tests.
        Dim objWindow As frmEventLog = Application.OpenForms.OfType(Of frmEventLog).Single()
        Assert.Equal(strLines, CType(objWindow.Controls(0), RichTextBox).Lines)
        objWindow.Close()
        ' The "Spotlight" event log gets one entry a line, time stamp included.
        Assert.Equal(strLines, New EventLog("Spotlight").Entries.Cast(Of EventLogEntry).Select(Function(objEntry) objEntry.Message))
    End Sub

    <Fact>
    Public Sub EventViewerShowsClearsAndSaves()
        Using objWindow As New frmEventLog
            ' Initialize shows the window, and each DisplayEvent adds a line.
            objWindow.Initialize()
            objWindow.DisplayEvent("first")
            objWindow.DisplayEvent("second")
            Dim objText As RichTextBox = CType(objWindow.Controls(0), RichTextBox)
            Assert.True(objWindow.Visible)
            Assert.Equal("Spotlight Event Log", objWindow.Text)
            Assert.Equal({"first", "second"}, objText.Lines)

            Dim strFile As String = TempPath("s27.Log")
            ' The private SaveFileDialog property is reached by reflection to preset the file
            ' name, so accepting the dialog saves there.
            CType(GetType(frmEventLog).GetProperty("SaveFileDialog", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objWindow), SaveFileDialog).FileName = strFile
            Dim objFileMenu As MenuItem = objWindow.Menu.MenuItems(0)
            ' Item 2 of the File menu opens the dialog captioned "Save As", which Answer accepts;
            ' item 0 then empties the text box.
            Assert.Equal("Save As", Answer(Sub() objFileMenu.MenuItems(2).PerformClick()))
            Assert.Equal({"first", "second"}, File.ReadAllLines(strFile))
            objFileMenu.MenuItems(0).PerformClick()
            Assert.Equal("", objText.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExceptionManagerLogsAndShowsTheTextFromItsResources()
        Dim strResources As String = TempPath("s28.resources"), strLog As String = TempPath("s28.log")
        Program.WriteResources(strResources)
        ' The manager gets the example assembly, the logger returned by StartLogging and the same
        ' log file.
        Dim objManager As New ExceptionManager(GetType(Program).Assembly, Program.StartLogging(strLog, LogDestinationTypes.Log), strLog)
        ' The resource key "NotFound" selects the message box text, while the log gets only the
        ' exception's type and message.
        Dim strShown As String = Answer(Sub() objManager.HandleException(MessageBoxIcon.Error, New FileNotFoundException("no client file"), strResources, "NotFound", ExceptionStackLevel.Summary))
        Assert.Equal("Spotlight Error|The client could not be found.", strShown)
        Assert.Equal({"System.IO.FileNotFoundException: no client file"}, Logged(strLog))
    End Sub

    <Fact>
    Public Sub CommandLineParsesNameValueArguments()
        ' The arguments are /Name:value pairs split on spaces; the double space after password1 is
        ' tolerated.
        Dim objLine As New CommandLine("/FileName:huey.xml /Password:password1  /Level:3")
        ' Indexes count from 1: 1 is FileName and 3 is Level.
        Assert.Equal("huey.xml", objLine.GetValue(1))
        Assert.Equal("3", objLine.GetValue(3))
        ' A new name is added at the end; StreamOut writes each pair as /Name:value followed by
        ' one space, the last one included.
        objLine("Mode") = "batch"
        Assert.Equal("/FileName:huey.xml /Password:password1 /Level:3 /Mode:batch ", objLine.StreamOut())
    End Sub

    <Fact>
    Public Sub ConfigFileReaderReadsTheCustomConfig()
        Assert.True(ConfigFileReader.ConfigFileExists(GetType(Program).Assembly))
        Assert.Equal("127.0.0.1", Program.RemotingSetting().GetAttribute("host"))
    End Sub

    <Fact>
    Public Sub RemotingServesAnObjectOnTheConfiguredHost()
        ' The host comes from the same remoting setting as above, and the served object echoes the
        ' text after "echo: ".
        Assert.Equal("echo: over http", Program.ServeAndCall(Program.RemotingSetting().GetAttribute("host"), 0, "over http"))
    End Sub

    <Fact>
    Public Sub ResourcesGiveTextsAndConvertedImages()
        Dim strFile As String = TempPath("s32.resources")
        Program.WriteResources(strFile)
        Assert.Equal("Hello from the resources", ResourceMananger.GetString(strFile, "Greeting"))
        ' The resource named Icon reads back as a 32 by 32 bitmap, and the one named Bitmap as a
        ' 24 by 16 icon.
        Assert.Equal(New Size(32, 32), ResourceMananger.GetBitmap(strFile, "Icon").Size)
        Assert.Equal(New Size(24, 16), ResourceMananger.GetIcon(strFile, "Bitmap").Size)
    End Sub

    <Fact>
    Public Sub EncryptionRoundTrips()
        Const Text As String = "Driver={MariaDB};Uid=ann|42|Ann"
        Dim strRC4 As String = CryptUtilities.EncryptString(Text, "secret")
        ' Text has 31 characters, and the two-argument form gives 62 hex digits, two for each
        ' character.
        Assert.Matches("^[0-9A-F]{62}$", strRC4)
        Assert.Equal(Text, CryptUtilities.DecryptString(strRC4, "secret"))
        Dim strRijndael As String = CryptUtilities.EncryptString(Text, "secret", "vector")
        ' With the vector the result is 64 hex digits, 32 bytes, for the same 31 characters.
        Assert.Matches("^[0-9A-F]{64}$", strRijndael)
        Assert.Equal(Text, CryptUtilities.DecryptString(strRijndael, "secret", "vector"))
        ' A non-ASCII character round-trips as well.
        Assert.Equal("Zo" & ChrW(&HEB), CryptUtilities.DecryptString(CryptUtilities.EncryptString("Zo" & ChrW(&HEB), "secret", "vector"), "secret", "vector"))
    End Sub

    <Fact>
    Public Sub AgesAndYearDifferences()
        ' #2/4/2001# is 4 February 2001, a year and a month after 1 January 2000: True gives 1 and
        ' False gives 2, while an exact year gives 1 with False.
        Assert.Equal(1, Spotlight.SLDate.GetYearsDifference(#1/1/2000#, #2/4/2001#, True))
        Assert.Equal(2, Spotlight.SLDate.GetYearsDifference(#1/1/2000#, #2/4/2001#, False))
        Assert.Equal(1, Spotlight.SLDate.GetYearsDifference(#3/1/2023#, #3/1/2024#, False))
        ' For a birth on the 1st of this month thirty years back, the age at the next birthday is
        ' 31.
        Assert.Equal(31L, Spotlight.SLDate.GetAgeAtNextBirthday(New Date(Today.Year - 30, Today.Month, 1)))
    End Sub

End Class
