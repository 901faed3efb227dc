' Groups the input files of one conversion project by kind and loads the resource types to
' exclude. The constructor sorts each project file by its extension into the gfx, snippet, zipped
' dg5, dg5 and JSON lists, wrapping each in the matching info class. It then reads the excluded
' types from the XML file named by its last argument.
Imports Braretix.Gpl.Conversion.Lexicon

Imports System.IO
Imports System.Xml

Namespace Lexicon

    Public Class ProjectInfo
        Inherits BasicInfo

        Private m_Loaded As Boolean
        Private m_ExcludedResourceTypes As List(Of String) = New List(Of String)

        Public ReadOnly Property Owner As LexiconManager

        Public ReadOnly Property LexiconFileInfo As LexiconExcelFileInfo

        Public Property GfxFiles As New List(Of ProjectGFXFileInfo)()
        Public Property SnippetFiles As New List(Of SnippetFileInfo)()
        Public Property ZipDg5Files As New List(Of ProjectDG5ZipFileInfo)()
        Public Property Dg5Files As New List(Of FileInfo)()
        Public Property JSonFiles As New List(Of FileInfo)()
        Public ReadOnly Property Loaded As Boolean
            Get
                Return m_Loaded
            End Get
        End Property

        Public ReadOnly Property ExcludedResourceTypes As List(Of String)
            Get
                Return m_ExcludedResourceTypes
            End Get
        End Property

        Public Sub New(owner As LexiconManager, projectInfos As Dictionary(Of String, FileInfo), lexiconfile As LexiconExcelFileInfo, conversionTasks As LexiconConversionTasks, excludedResourceTypes As String)
            _Owner = owner
            ' A new LexiconExcelFileInfo is built from the given file's name and column index
            ' instead of keeping the caller's object.
            _LexiconFileInfo = New LexiconExcelFileInfo(lexiconfile.Name, lexiconfile.ExcelColumnIndex)
            For Each projectFile In projectInfos.Values
                ' Extensions are matched without a leading dot, and a file with any other
                ' extension is skipped.
                Select Case FileInfo.GetExtension(projectFile.Name)
                    Case "zip"
                        Me.ZipDg5Files.Add(New ProjectDG5ZipFileInfo(projectFile))
                    Case "dg5"
                        Me.Dg5Files.Add(New ProjectDG5FileInfo(projectFile))
                    Case "json"
                        Me.JSonFiles.Add(New ProjectJSonFileInfo(projectFile))
                    Case "gfx"
                        Me.GfxFiles.Add(New ProjectGFXFileInfo(projectFile))
                    Case "sptx"
                        Me.SnippetFiles.Add(New SnippetFileInfo(projectFile))
                    Case Else
                        Continue For
                End Select
            Next
            LoadExcludedResourceTypes(excludedResourceTypes)

        End Sub

        Public Sub LoadExcludedResourceTypes(xmlFileName As String)
            ' The argument is a file path; if the file does not exist, the list is left as it is.
            If System.IO.File.Exists(xmlFileName) Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(xmlFileName)
                ' Every ResourceType element at any depth adds its inner text. Calls append, so
                ' repeated loads or repeated elements produce duplicate entries.
                For Each node As XmlNode In xmlDoc.SelectNodes("//ResourceType")
                    m_ExcludedResourceTypes.Add(node.InnerText)
                Next
            End If
        End Sub

    End Class
End Namespace
