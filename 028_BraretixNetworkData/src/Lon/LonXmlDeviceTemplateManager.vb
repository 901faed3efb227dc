' Keeps an in-memory registry of device template XML strings, keyed by program id, for lookup when
' a device's template is needed. Templates arrive as strings, single files or whole folders, and
' all routes end in RegisterTemplate(String, Boolean, String). That method parses the programId
' attribute of the DeviceTemplate root, stores the text, and can also write it to the folder for
' new templates. GetTemplate and IsTemplateExistsForProgramId derive their key the same way as
' registration, so lookups match regardless of case.
Imports System.Xml
Imports Braretix.Shared.Xml
Imports System.IO

Namespace Lon


    Public NotInheritable Class LonXmlDeviceTemplateManager

        'values are the xml string content
        'keys are lowercase program ids
        Private Shared _Templates As New Dictionary(Of String, String)


        Private Sub New()
            'prevent any instantiation
        End Sub

        ''' <summary>
        ''' The shared constructor appends Lon and Discovered after this initializer runs, giving
        ''' the application folder plus Templates\Lon\Discovered, unless
        ''' SetFolderForNewTemplateFiles replaces it later.
        ''' </summary>
        Private Shared _NewTemplatesFolderName As String = Path.Combine(My.Application.Info.DirectoryPath, "Templates")
        Shared Sub New()
            _NewTemplatesFolderName = Path.Combine(_NewTemplatesFolderName, "Lon")
            _NewTemplatesFolderName = Path.Combine(_NewTemplatesFolderName, "Discovered")
        End Sub

        Public Shared Sub RegisterTemplate(ByVal templateXml As String)
            RegisterTemplate(templateXml, False)
        End Sub

        Public Shared Sub RegisterTemplate(ByVal templateXml As String, ByVal saveToDisk As Boolean)
            RegisterTemplate(templateXml, saveToDisk, String.Empty)
        End Sub

        ''' <summary>
        ''' Invalid XML throws from LoadXml, and a document without a programId attribute on
        ''' DeviceTemplate is ignored. Registering the same program id again replaces the stored
        ''' text.
        ''' </summary>
        Public Shared Sub RegisterTemplate(ByVal templateXml As String, ByVal saveToDisk As Boolean, ByVal templateName As String)
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(templateXml)
            Dim pidAtt As XmlNode = doc.SelectSingleNode("/DeviceTemplate/@programId")
            If pidAtt Is Nothing Then Exit Sub
            Dim pid As New ProgramIdInfo(pidAtt.Value)
            ' The key drops the first character of the program id and lowercases the rest; for
            ' example, a ProgramId of "9ABCDEF" is stored under "abcdef".
            Dim key As String = pid.ProgramId.Substring(1).ToLower
            If _Templates.ContainsKey(key) Then
                _Templates(key) = templateXml
            Else
                _Templates.Add(key, templateXml)
            End If
            If Not saveToDisk Then Exit Sub
            Dim fileName As String
            ' Without a template name, the file is named after the uppercased program id. An
            ' existing file of that name is overwritten, and the folder is created on first save.
            If String.IsNullOrEmpty(templateName) Then
                fileName = pid.ProgramId.ToUpper & ".xml"
            Else
                fileName = templateName & ".xml"
            End If
            fileName = Path.Combine(_NewTemplatesFolderName, fileName)
            'ensure folder exists
            If Not Directory.Exists(_NewTemplatesFolderName) Then Directory.CreateDirectory(_NewTemplatesFolderName)
            File.WriteAllText(fileName, templateXml)
        End Sub

        ''' <summary>
        ''' Any exception while loading or reading the file is swallowed, so one bad file does not
        ''' stop a folder scan. Templates registered here are kept in memory only and never saved
        ''' back to disk.
        ''' </summary>
        Public Shared Sub RegisterTemplateFile(ByVal fileName As String)
            Try
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                doc.Load(fileName)
                If doc.SelectSingleNode("/DeviceTemplate/@programId") Is Nothing Then Exit Sub
                RegisterTemplate(File.ReadAllText(fileName))
            Catch ex As Exception
                'We need to catch in case of invalid xml content
            End Try
        End Sub

        Public Shared Sub RegisterTemplateFolder(ByVal folderName As String)
            RegisterTemplateFolder(folderName, True)
        End Sub

        Public Shared Sub RegisterTemplateFolder(ByVal folderName As String, ByVal recursive As Boolean)
            If Not Directory.Exists(folderName) Then Exit Sub
            ' A missing folder is skipped silently; otherwise every .xml file, including those in
            ' subfolders when recursive is True, is offered to RegisterTemplateFile.
            Dim fileNames As String() = Directory.GetFiles(folderName, "*.xml", CType(IIf(recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly), SearchOption))
            For Each fileName As String In fileNames
                RegisterTemplateFile(fileName)
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when no template was registered for this program id.
        ''' </summary>
        Public Shared Function GetTemplate(ByVal devicePid As ProgramIdInfo) As String
            Dim key As String
            key = devicePid.ProgramId.Substring(1).ToLower
            If _Templates.ContainsKey(key) Then Return _Templates(key)
            Return Nothing
        End Function

        ''' <summary>
        ''' Affects only templates saved after this call; files already written stay where they are.
        ''' </summary>
        Public Shared Sub SetFolderForNewTemplateFiles(ByVal folderName As String)
            _NewTemplatesFolderName = folderName
        End Sub

        Public Shared Function IsTemplateExistsForProgramId(ByVal devicePid As ProgramIdInfo) As Boolean
            Dim key As String
            key = devicePid.ProgramId.Substring(1).ToLower
            Return _Templates.ContainsKey(key)
        End Function

    End Class
End Namespace
