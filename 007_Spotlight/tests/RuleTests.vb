Imports System.Drawing
Imports System.IO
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

Public Class LoggerRules

    <Fact>
    Public Sub AClosedViewerIsReplacedByTheNextMessage()
        ' An empty file name with the Window destination sends messages to an on-screen event log
        ' form.
        Program.StartLogging("", LogDestinationTypes.Window)
        Dim objSender As New Program.Component
        LoggerFunctions.TraceLog(objSender, "rule first")
        Dim objFirst As frmEventLog = Application.OpenForms.OfType(Of frmEventLog).Single()
        objFirst.Close()
        ' Logging again after the form is closed opens a new form rather than writing to the
        ' closed one.
        LoggerFunctions.TraceLog(objSender, "rule second")
        Dim objSecond As frmEventLog = Application.OpenForms.OfType(Of frmEventLog).Single()
        Assert.NotSame(objFirst, objSecond)
        ' Each message appears in the form's first control after a ">> " prefix, so the newest
        ' text ends the control's text.
        Assert.EndsWith(">> rule second", objSecond.Controls(0).Text)
        objSecond.Close()
    End Sub

    <Fact>
    Public Sub TraceIsLoggedOnlyWhileLogTraceButErrorsAlways()
        Dim strFile As String = TempPath("trace.log")
        Program.StartLogging(strFile, LogDestinationTypes.Log)
        ' LogTrace False silences TraceLog for this sender, but the test expects ErrorLog to be
        ' written regardless.
        Dim objQuiet As New Program.Component With {.LogTrace = False}
        LoggerFunctions.TraceLog(objQuiet, "rule hidden")
        LoggerFunctions.ErrorLog(objQuiet, "rule failed")
        Assert.Equal({"rule failed"}, Logged(strFile))
    End Sub

    <Fact>
    Public Sub AFailingDestinationIsRethrownAsAPlainException()
        ' The folder does not exist, so writing fails. DoLog is expected to rethrow as a plain
        ' System.Exception whose message names DirectoryNotFoundException.
        Dim objLogger As Logger = Program.StartLogging(TempPath("no/such/folder.log"), LogDestinationTypes.Log)
        Dim objError As System.Exception = Assert.Throws(Of System.Exception)(Sub() objLogger.DoLog("rule lost"))
        Assert.Contains("DirectoryNotFoundException", objError.Message)
    End Sub

    <Fact>
    Public Sub EveryReferenceGetsTheOneCountedLogger()
        ' Both calls return the same shared Logger, and Instance counts the references handed out.
        Dim objFirst As Logger = LoggerFunctions.InitializeLoggerReference()
        Dim objSecond As Logger = LoggerFunctions.InitializeLoggerReference()
        Dim intCount As Integer = objSecond.Instance
        Assert.Same(objFirst, objSecond)
        ' DisposeLogger clears the caller's variable and lowers Instance by one; the logger stays
        ' reachable through objFirst.
        LoggerFunctions.DisposeLogger(objSecond)
        Assert.Null(objSecond)
        Assert.Equal(intCount - 1, objFirst.Instance)
    End Sub

    <Fact>
    Public Sub WithoutAFileNameExceptionsGoToTheViewerAndTheFileBesideTheAssembly()
        ' With no file name, the logger derives one from the assembly passed to ExceptionManager,
        ' and the exception is also shown in the form.
        Dim objLogger As Logger = Program.StartLogging("", LogDestinationTypes.Log)
        Dim objAssembly As Reflection.Assembly = GetType(LoggerRules).Assembly
        Dim objManager As New ExceptionManager(objAssembly, objLogger)
        objManager.HandleException(New FileNotFoundException("rule gone"), ExceptionStackLevel.Summary)
        Dim objWindow As frmEventLog = Application.OpenForms.OfType(Of frmEventLog).Single()
        Assert.EndsWith(">> System.IO.FileNotFoundException: rule gone", objWindow.Controls(0).Text)
        objWindow.Close()
        ' For example, a tests assembly in C:\bin gives C:\bin\Spotlight.Tests.dll.log.
        Assert.Equal(Path.GetDirectoryName(objAssembly.Location) & "\Spotlight.Tests.dll.log", objLogger.Filename)
    End Sub

End Class

Public Class ExceptionRules

    <Fact>
    Public Sub StackLevelsChooseHowMuchIsLogged()
        Dim objLogger As Logger = Program.StartLogging(TempPath("levels.log"), LogDestinationTypes.Log)
        Dim objManager As New ExceptionManager(GetType(Program).Assembly, objLogger, objLogger.Filename)
        Dim objError As System.Exception = Nothing
        Try
            ' Throws a real exception so that it carries a stack trace with frames from both the
            ' framework and this method.
            Integer.Parse("x")
        Catch ex As FormatException
            objError = ex
        End Try
        Dim strLogged(2) As String
        ' Levels 0 to 2 are cast to ExceptionStackLevel. Each level writes to its own file, so the
        ' text read back belongs to that level only. The split keeps what follows the first ">> ".
        For intLevel As Integer = 0 To 2
            objLogger.Filename = TempPath("level" & intLevel & ".log")
            objManager.HandleException(objError, CType(intLevel, ExceptionStackLevel))
            strLogged(intLevel) = File.ReadAllText(objLogger.Filename).Split({">> "}, 2, StringSplitOptions.None)(1).TrimEnd()
        Next
        ' Summary is just "type: message". Intemediate keeps frames from this code but drops
        ' System frames. Complete matches the exception's full ToString.
        Assert.Equal("System.FormatException: " & objError.Message, strLogged(ExceptionStackLevel.Summary))
        Assert.DoesNotContain("at System.", strLogged(ExceptionStackLevel.Intemediate))
        Assert.Contains("at SpotlightTests.ExceptionRules.StackLevelsChooseHowMuchIsLogged", strLogged(ExceptionStackLevel.Intemediate))
        Assert.Equal(objError.ToString().TrimEnd(), strLogged(ExceptionStackLevel.Complete))
    End Sub

    <Fact>
    Public Sub TheUserSeesTheGivenTextOrAnUnspecifiedError()
        Dim strResources As String = TempPath("rules.resources"), strLog As String = TempPath("shown.log")
        ' Writes a resource file for the next calls to read text from.
        Program.WriteResources(strResources)
        Dim objManager As New ExceptionManager(GetType(Program).Assembly, Program.StartLogging(strLog, LogDestinationTypes.Log), strLog)
        Dim objError As New FileNotFoundException("gone")
        ' Each expected value pairs the caption and the text shown to the user with "|". Text
        ' passed directly is shown as is.
        Assert.Equal("Spotlight Error|Please try again.", Answer(Sub() objManager.HandleException(objError, ExceptionStackLevel.Summary, MessageBoxIcon.Warning, "Please try again.")))
        ' A resource name that is not in the file, or a blank one on the next line, falls back to
        ' "Unspecified system error".
        Assert.Equal("Spotlight Error|Unspecified system error", Answer(Sub() objManager.HandleException(MessageBoxIcon.Error, objError, strResources, "NoSuchText")))
        Assert.Equal("Spotlight Error|Unspecified system error", Answer(Sub() objManager.HandleException(MessageBoxIcon.Error, objError, strResources, " ")))
        ' Each of the three handled exceptions adds one line to the log.
        Assert.Equal(3, Logged(strLog).Length)
    End Sub

End Class

Public Class CommandLineRules

    <Fact>
    Public Sub RepeatedNamesAndNamesWithoutAValueAreRefused()
        ' Names are compared without case, so Level and level count as a repeat. A name with no
        ' ":value" is refused.
        Assert.Throws(Of System.Exception)(Function() New CommandLine("/Level:1 /level:2"))
        Assert.Throws(Of System.Exception)(Function() New CommandLine("/Level"))
        Dim objLine As New CommandLine("/Level:1")
        ' The indexer finds the parameter by name without regard to case. With one parameter,
        ' GetValue(1) reads it and GetValue(2) is out of range.
        objLine("LEVEL") = "2"
        Assert.Equal("2", objLine.GetValue(1))
        Assert.Throws(Of IndexOutOfRangeException)(Function() objLine.GetValue(2))
    End Sub

    <Fact>
    Public Sub AnEmptyValueLeavesTheNextParameters()
        ' An empty value after "/A:" does not swallow "/B:2". StreamOut writes each parameter as
        ' /Name:Value followed by a space, including the last.
        Assert.Equal("/A: /B:2 ", New CommandLine("/A: /B:2").StreamOut())
    End Sub

End Class

Public Class FileRules

    <Fact>
    Public Sub AMissingOrBrokenConfigFileIsFatal()
        Dim objLibrary As Reflection.Assembly = GetType(ConfigFileReader).Assembly
        ' The library has no config file beside it, so reading one throws a message that names the
        ' dll.
        Assert.False(ConfigFileReader.ConfigFileExists(objLibrary))
        Assert.Contains("Config File missing for Spotlight.dll", Assert.Throws(Of System.Exception)(Function() ConfigFileReader.GetConfigFileAsXMLDocument(objLibrary)).Message)
        Dim objTests As Reflection.Assembly = GetType(FileRules).Assembly
        Dim strFile As String = ConfigFileReader.ConfigFileName(objTests)
        ' Writes an unclosed root element so that parsing fails. The Finally block removes the
        ' file so later runs see no config file.
        File.WriteAllText(strFile, "<configuration>")
        Try
            Assert.Contains("Error in Custom Configuration file", Assert.Throws(Of System.Exception)(Function() ConfigFileReader.GetConfigFileAsXMLDocument(objTests)).Message)
        Finally
            File.Delete(strFile)
        End Try
    End Sub

    <Fact>
    Public Sub ResourcesOfTheWrongKindGiveNothingAndAMissingFileThrows()
        Dim strFile As String = TempPath("kinds.resources")
        Program.WriteResources(strFile)
        ' GetString gives Nothing both for an entry that is not text and for a missing name, and
        ' GetBitmap gives Nothing for a text entry. Only a missing file throws.
        Assert.Null(ResourceMananger.GetString(strFile, "Icon"))
        Assert.Null(ResourceMananger.GetString(strFile, "NoSuchText"))
        Assert.Null(ResourceMananger.GetBitmap(strFile, "Greeting"))
        Assert.Throws(Of System.Exception)(Function() ResourceMananger.GetString(TempPath("none.resources"), "Greeting"))
        Dim objBitmap As New Bitmap(2, 2)
        ' Given a Bitmap, GetBitmapFromObject returns that same instance rather than a copy.
        Assert.Same(objBitmap, Spotlight.Drawing.ImageConverter.GetBitmapFromObject(objBitmap))
    End Sub

End Class

Public Class ValueRules

    <Fact>
    Public Sub HexKeepsTwoDigitsACharacterAndOnlyTheKeyDecrypts()
        ' Each character becomes two uppercase hex digits, keeping the leading zero: "A" is 41 and
        ' a line feed is 0A.
        Assert.Equal("410A", CryptUtilities.StringToHex("A" & vbLf))
        Assert.Equal("A" & vbLf, CryptUtilities.HexToString("410A"))
        ' HexToArray fills the ByRef array, one byte for each pair of digits.
        Dim bytHex() As Byte = Nothing : CryptUtilities.HexToArray("410A", bytHex)
        Assert.Equal(New Byte() {&H41, &HA}, bytHex)
        ' Decrypting with a key other than the one used to encrypt does not give back the plain
        ' text.
        Assert.NotEqual("Plain1", CryptUtilities.DecryptString(CryptUtilities.EncryptString("Plain1", "key1"), "key2"))
        Assert.False(CryptUtilities.IsEncrypted("Plain1"))
        Assert.True(CryptUtilities.IsEncrypted("Plain 1"))
    End Sub

    <Fact>
    Public Sub UnsetDatesAndBackwardSpansGiveZeroYears()
        ' An unset date gives 0. A time-only literal is a date in year 1, so the span is backward
        ' and also gives 0, as does the reversed span on the last line.
        Assert.Equal(0, Spotlight.SLDate.GetYearsDifference(Nothing, #1/1/2020#, True))
        Assert.Equal(0, Spotlight.SLDate.GetYearsDifference(#1/1/2000#, #12:00:00 PM#, False))
        Assert.Equal(0, Spotlight.SLDate.GetYearsDifference(#1/1/2020#, #1/1/2000#, False))
    End Sub

End Class
