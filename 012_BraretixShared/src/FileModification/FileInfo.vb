' Holds the contents of one file for editing, either as raw text or, after LoadXmlDocument, as a
' parsed XML document, and writes the edited form back with SaveFile. A ZIP archive is unpacked
' into a temporary folder, and its main.xml, or else its first file, becomes the edited text.
' SaveFile then re-packs that folder over the archive and deletes it. Raw-text and XML editing
' exclude each other: loading the XML empties the text, and RegexReplace acts only while no
' document is loaded.
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports Braretix.[Shared].Tools

Namespace FileModification
    Public Class FileInfo
        Private m_Filename As String
        Private m_FileText As String
        Private m_XmlDocument As XmlDocument
        ''' <summary>
        ''' Set only for ZIP input; SaveFile deletes this folder after re-zipping.
        ''' </summary>
        Private m_ZipTemporaryFolder As String
        Private m_MainZippedFilename As String

        Public ReadOnly Property Filename() As String
            Get
                Return m_Filename
            End Get
        End Property

        Public ReadOnly Property FileText() As String
            Get
                Return m_FileText
            End Get
        End Property

        Public ReadOnly Property XmlDocument() As XmlDocument
            Get
                Return m_XmlDocument
            End Get
        End Property

        Public Sub New(ByVal filename As String)
            m_Filename = filename

            If ZipCompressionTools.IsValidZipFile(filename) Then
                m_ZipTemporaryFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
                ZipCompressionTools.ExtractZipFile(filename, m_ZipTemporaryFolder)

                Dim files() As String = Directory.GetFiles(m_ZipTemporaryFolder)
                ' Directory.GetFiles lists only the top level, so main.xml must sit at the archive
                ' root; the comparison ignores case.
                Dim mainFileIndex As Integer = Array.FindIndex(files, Function(filePath) filePath.ToLower() = Path.Combine(m_ZipTemporaryFolder, "main.xml").ToLower())

                If mainFileIndex >= 0 Then
                    m_FileText = File.ReadAllText(files(mainFileIndex))
                    m_MainZippedFilename = files(mainFileIndex)
                ElseIf files.Length > 0 Then
                    m_FileText = File.ReadAllText(files(0))
                    m_MainZippedFilename = files(0)
                Else
                    ' An empty archive leaves both m_FileText and m_MainZippedFilename as Nothing.
                    Directory.Delete(m_ZipTemporaryFolder, True)
                End If
            Else
                m_FileText = File.ReadAllText(filename)
            End If
        End Sub

        Public Sub LoadXmlDocument()
            If m_XmlDocument Is Nothing Then
                m_XmlDocument = New XmlDocument()
                ' With no resolver, external DTDs and entities referenced by the text are not
                ' fetched.
                m_XmlDocument.XmlResolver = Nothing
                m_XmlDocument.LoadXml(m_FileText)
                ' From here the XML document is the only copy of the content.
                m_FileText = String.Empty
            End If
        End Sub

        Public Sub RegexReplace(ByVal searchPattern As String, ByVal replacePattern As String)
            If Me.XmlDocument Is Nothing Then
                m_FileText = Regex.Replace(m_FileText, searchPattern, replacePattern, RegexOptions.IgnoreCase)
            End If
        End Sub

        Public Function GetRegexGroupValue(ByVal pattern As String, ByVal groupName As String) As String
            ' Searches the raw text case-sensitively, so after LoadXmlDocument it sees only an
            ' empty string and returns String.Empty.
            Dim match As Match = Regex.Match(m_FileText, pattern)

            If match.Success AndAlso match.Groups(groupName).Success Then
                Return match.Groups(groupName).Value
            End If

            Return String.Empty
        End Function

        Public Sub SaveFile()
            Dim filenameToSave As String = Me.Filename

            If Not String.IsNullOrEmpty(m_MainZippedFilename) Then
                filenameToSave = m_MainZippedFilename
            End If

            ' Attributes such as read-only are cleared for the write and restored afterwards.
            Dim savedAttributes As FileAttributes = File.GetAttributes(filenameToSave)
            File.SetAttributes(filenameToSave, FileAttributes.Normal)

            If m_XmlDocument IsNot Nothing Then
                Dim settings As New XmlWriterSettings()
                ' Indenting with empty indent characters puts each element on its own line without
                ' leading spaces.
                settings.IndentChars = ""
                settings.OmitXmlDeclaration = True
                settings.NewLineChars = Environment.NewLine
                settings.Indent = True

                Using writer As XmlWriter = XmlWriter.Create(filenameToSave, settings)
                    Me.XmlDocument.Save(writer)
                End Using
            Else
                File.WriteAllText(filenameToSave, m_FileText)
            End If

            File.SetAttributes(filenameToSave, savedAttributes)

            If Not String.IsNullOrEmpty(m_MainZippedFilename) Then
                savedAttributes = File.GetAttributes(Me.Filename)
                File.SetAttributes(Me.Filename, FileAttributes.Normal)
                ' The temporary folder is deleted right after re-zipping, so the extracted file
                ' written above no longer exists for any later call.
                ZipCompressionTools.ZipFiles(Me.Filename, New String() {m_ZipTemporaryFolder})
                File.SetAttributes(Me.Filename, savedAttributes)
                Directory.Delete(m_ZipTemporaryFolder, True)
            End If
        End Sub
    End Class
End Namespace
