' Locates and loads an XML configuration file that sits beside an assembly and is named after the
' assembly's code base with ".custom.config" appended. ConfigFileName builds that local path,
' ConfigFileExists tests it on disk, and GetConfigFileAsXMLDocument calls both before loading the
' file. All members are shared and keep no state between calls. Each failure is rethrown as a
' plain System.Exception carrying the caught exception's text, so callers cannot catch by the
' original exception type.
Option Explicit On 
Option Strict On 

Imports System.IO
Imports System.Reflection
Imports system.Xml


Namespace Configuration
    Public NotInheritable Class ConfigFileReader

#Region "Configuration File Name"

        Public Shared Function ConfigFileName(ByVal SenderAssembly As Assembly) As String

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
                ' * ----------------------------------------------------------------------
                ' * Locate the Configuration File with the same name as the
                ' * Codebase name
                ' * ----------------------------------------------------------------------
                objAssemblyName = SenderAssembly.GetName

                strCodeBaseFileName = objAssemblyName.CodeBase & ".custom.config"
                ' GetDirectoryName turns the URI's forward slashes into backslashes and leaves a
                ' "file:\" prefix, which is removed next (under Mono the slashes stay and the prefix is
                ' "file:").
                strFileName = Path.GetDirectoryName(strCodeBaseFileName)

                ' * ----------------------------------------------------------------------
                ' * Replace the file:\ part of the Directory structure name
                ' * ----------------------------------------------------------------------
                strFileName = strFileName.Replace("file:\", "").Replace("file:", "")

                strFileName = strFileName & "\" & Path.GetFileName(strCodeBaseFileName)

            Catch e As System.Exception
                ' e.ToString puts the original type, message and stack trace into the new message,
                ' but the caught exception is not attached as InnerException.
                Throw New System.Exception(e.ToString)
            Finally
                objAssemblyName = Nothing
            End Try

            ' * ----------------------------------------------------------------------
            ' * Set the return value
            ' * ----------------------------------------------------------------------
            strResult = strFileName
            ' * ----------------------------------------------------------------------

            Return strResult

        End Function

#End Region

#Region "Shared Methods"

        Public Shared Function ConfigFileExists(ByVal SenderAssembly As Assembly) As Boolean

            ' * ----------------------------------------------------------------------
            ' * Return from Function
            ' * ----------------------------------------------------------------------  
            Dim blnConfigurationFileExists As Boolean
            blnConfigurationFileExists = False

            Try
                ' File.Exists gives False instead of throwing for a path it cannot check, so an
                ' unreadable location reads as a missing file.
                blnConfigurationFileExists = File.Exists(ConfigFileName(SenderAssembly))
            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            End Try

            Return blnConfigurationFileExists

        End Function

        Public Shared Function GetConfigFileAsXMLDocument(ByVal SenderAssembly As Assembly) As XmlDocument
            ' * ----------------------------------------------------------------------
            ' * Declaration
            ' * ----------------------------------------------------------------------
            Dim objDataSet As XmlDocument = Nothing
            Dim objXMLDocument As XmlDocument = Nothing

            Try

                ' A missing file is reported here with the assembly's file name from Location,
                ' before any load is tried.
                If Not ConfigFileExists(SenderAssembly) Then

                    Throw New System.Exception("Fatal Error: Config File missing for " & Path.GetFileName(SenderAssembly.Location))

                End If

                objDataSet = New XmlDocument()
                ' With no resolver, external resources that the file refers to, such as a DTD, are
                ' not fetched while loading.
                objDataSet.XmlResolver = Nothing

                Try

                    ' The path is built again here rather than reused from the existence check.
                    objDataSet.Load(ConfigFileName(SenderAssembly))
                    objXMLDocument = objDataSet

                Catch e As System.Exception

                    ' Any load or parse error is replaced by this generic message, and the outer
                    ' catch then wraps it once more.
                    Throw New System.Exception("Fatal Error: Error in Custom Configuration file.")

                End Try

            Catch e As System.Exception

                Throw New System.Exception(e.ToString)

            Finally

                ' This clears only the local reference. objXMLDocument still holds the loaded
                ' document.
                objDataSet = Nothing

            End Try

            ' The result is never Nothing, because every path that fails to load throws first.
            Return objXMLDocument

        End Function

#End Region

    End Class
End Namespace
