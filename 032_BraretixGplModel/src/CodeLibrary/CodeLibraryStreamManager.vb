Imports System.IO
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Tools

Namespace CodeLibrary

    ''' <summary>
    ''' Reads and writes code snippets (.spt, .sptx). A snippet file is a zip holding Snippet.xml,
    ''' the snippet written by the XML formatter, and the outer entries the formatter writes apart,
    ''' as in a project file. A snippet stored as plain XML is read as well.
    ''' </summary>
    Public NotInheritable Class CodeLibraryStreamManager

        Public Const SnippetEntryName As String = "Snippet.xml"

        Private Shared ReadOnly _Instance As New CodeLibraryStreamManager()

        Public Shared ReadOnly Property Instance As CodeLibraryStreamManager
            Get
                Return _Instance
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Function OpenSnippet(fileName As String) As CodeSnippetPlaceHolder
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Return OpenSnippet(stream)
            End Using
        End Function

        Public Function OpenSnippet(stream As Stream) As CodeSnippetPlaceHolder
            Dim missingReferences As New List(Of MissingReferenceInfo)
            If ZipCompressionTools.ValidateZipStream(stream) Then
                Return DirectCast(ProjectStreamManager.ReadXmlZip(stream, SnippetEntryName, missingReferences), CodeSnippetPlaceHolder)
            Else
                stream.Seek(0, SeekOrigin.Begin)
                Return DirectCast(ProjectStreamManager.ReadXml(stream, Nothing, missingReferences), CodeSnippetPlaceHolder)
            End If
        End Function

        Public Sub SaveSnippet(snippet As CodeSnippetPlaceHolder, fileName As String)
            Using stream As New FileStream(fileName, FileMode.Create)
                SaveSnippet(snippet, stream)
            End Using
        End Sub

        Public Sub SaveSnippet(snippet As CodeSnippetPlaceHolder, stream As Stream)
            ProjectStreamManager.WriteXmlZip(stream, snippet, SnippetEntryName, New List(Of ZipEntry))
        End Sub

        ''' <summary>
        ''' Returns a copy of the snippet made by writing it and reading it back.
        ''' </summary>
        Public Function CloneBySerialization(snippet As CodeSnippetPlaceHolder) As CodeSnippetPlaceHolder
            Using buffer As New MemoryStream()
                SaveSnippet(snippet, buffer)
                buffer.Seek(0, SeekOrigin.Begin)
                Return OpenSnippet(buffer)
            End Using
        End Function

    End Class

End Namespace
