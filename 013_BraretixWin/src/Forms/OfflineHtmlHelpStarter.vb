' Serves help from a zip archive that holds offline HTML pages. StartHelp extracts the zip into a
' folder under the common application data path, finds the mapping script in it, looks up the
' topic for the keyword and opens that page with the shell. Errors are mapped to StartError codes
' by exception type: ArgumentException gives NotSupported, FileNotFoundException gives
' Unreachable, and anything else gives Unexpected.
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports System
Imports System.IO
Imports System.Linq

Namespace Forms

    Public Class OfflineHtmlHelpStarter
        Inherits HelpStarter

        Private Const MappingFilename As String = "en-mapping.js"

        Public Overrides Function CanStart(helpNamespace As String) As Boolean
            Return IsOfflineHelp(helpNamespace)
        End Function

        ''' <summary>
        ''' The ArgumentException handler also catches ArgumentOutOfRangeException from Substring
        ''' when the mapping file has no brace.
        ''' </summary>
        Public Overrides Function StartHelp(helpNamespace As String, helpKeyword As Integer) As Integer
            If Not IsOfflineHelp(helpNamespace) Then
                Return CInt(StartError.NotSupported)
            End If

            Try
                Dim helpFilename As String = GetOfflineHtmlHelpFilename(helpNamespace, helpKeyword)

                Return OpenHelpTopic(helpFilename)
            Catch ex As ArgumentException
                Return CInt(StartError.NotSupported)
            Catch ex As FileNotFoundException
                Return CInt(StartError.Unreachable)
            Catch ex As Exception
                Return CInt(StartError.Unexpected)
            End Try
        End Function

        Private Function IsOfflineHelp(helpNamespace As String) As Boolean
            Return String.Equals(HelpStarter.GetUrlFileExtension(helpNamespace), ".zip", StringComparison.InvariantCultureIgnoreCase)
        End Function

        Private Function GetOfflineHtmlHelpFilename(helpNamespace As String, helpKeyword As Integer) As String
            Dim helpTopicFileName As String = HelpStarter.GetUrlFileName(helpNamespace)
            ' The folder name is the zip's own file name, so manual.zip extracts into a folder
            ' named manual.zip under the company and application folders. Each call extracts the
            ' archive again.
            Dim extractFolderPath As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData),
                                                ApplicationInformation.CompanyName, ApplicationInformation.ApplicationName, helpTopicFileName)

            ' Any earlier extraction is deleted first so stale topics never remain. Only
            ' FileNotFoundException escapes. Other delete or extraction errors are reported as
            ' ArgumentException.
            Try
                If Directory.Exists(extractFolderPath) Then
                    Directory.Delete(extractFolderPath, True)
                End If

                ZipCompressionTools.ExtractZipFile(helpNamespace, extractFolderPath)
            Catch ex As FileNotFoundException
                Throw
            Catch ex As Exception
                Throw New ArgumentException("Unzip of offline HTML help file failed", ex)
            End Try

            If Not Directory.Exists(extractFolderPath) Then
                Throw New ArgumentException("Unzip of offline HTML help file failed")
            End If

            ' The mapping file may sit at any depth in the archive, and the first match is used.
            Dim mappingFilePath As String = Directory.GetFiles(extractFolderPath, MappingFilename, SearchOption.AllDirectories).FirstOrDefault()
            If String.IsNullOrEmpty(mappingFilePath) Then
                Throw New ArgumentException(String.Format("File {0} not found in offline HTML help file", MappingFilename))
            End If

            Dim line As String = File.ReadAllText(mappingFilePath)
            ' Any text before the first opening brace is dropped, so only the object literal is
            ' parsed as JSON.
            Dim jsonObject As JObject = JObject.Parse(line.Substring(line.IndexOf("{")))
            ' For keyword 42 the JSONPath query picks the helptopic of the map entry whose appid
            ' equals '42'. If no entry matches, CStr yields Nothing and the check below throws.
            Dim helpTopic As String = CStr(jsonObject.SelectToken(String.Format("$.map[?(@.appid == '{0}')].helptopic", helpKeyword)))
            If String.IsNullOrEmpty(helpTopic) Then
                Throw New ArgumentException(String.Format("The help topic '{0}' can't be found in offline HTML help mapping file", helpKeyword))
            End If

            ' Mapping paths use forward slashes; converting them lets Contains match a file's full
            ' Windows path, which tells apart pages that share a file name in different folders.
            helpTopic = helpTopic.Replace("/", "\")
            Dim helpTopicName As String = Path.GetFileName(helpTopic)
            Dim helpFilePath As String = Directory.GetFiles(extractFolderPath, helpTopicName, SearchOption.AllDirectories).
            Where(Function(f) f.Contains(helpTopic)).FirstOrDefault()

            Return helpFilePath
        End Function

        ''' <summary>
        ''' Opens the page with the default handler. It is Overridable so the shell launch can be
        ''' replaced.
        ''' </summary>
        Protected Overridable Function OpenHelpTopic(helpTopicFilename As String) As Integer
            Dim helpProcess As Process = Process.Start(helpTopicFilename)
            Return If(helpProcess Is Nothing, 1, helpProcess.Id)
        End Function
    End Class

End Namespace
