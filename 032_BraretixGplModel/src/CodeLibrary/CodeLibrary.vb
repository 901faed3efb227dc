' CodeLibrary is the root node of a tree that mirrors a directory on disk. The constructor makes
' sure the directory exists, then ParseDirectory walks it recursively: each subdirectory becomes a
' folder node, and each file whose extension is in the snippet or project list becomes a link
' node. Nodes anywhere under this root report insertions and removals through NotifyNodeAdded and
' NotifyNodeRemoved, which raise NodeAdded and NodeRemoved. Refresh discards the tree and rebuilds
' it from disk.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.CodeLibrary
Imports Model_Strings = Braretix.Gpl.Model.My.Resources.Model_Strings


Namespace CodeLibrary


    ''' <summary>
    ''' This class defines the type of CodeLibraryNode corresponding to the CodeLibrary type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CodeLibrary
        Inherits CodeLibraryNode

#Region "Fields"

        Private m_Locked As Boolean
        ''' <summary>
        ''' Both lists are semicolon-separated extension patterns. The shared constructor replaces
        ''' these defaults when it can.
        ''' </summary>
        Private Shared _SnippetFileExtension As String = ".spt;.sptx"
        Private Shared _ProjectFileExtension As String = ".gpi;.gfx"

#End Region

#Region "Properties"

        Public Shared Property SnippetFileExtension() As String
            Get
                Return _SnippetFileExtension
            End Get
            Set(value As String)
                _SnippetFileExtension = value
            End Set
        End Property

        Public Overrides Property Name() As String
            Get
                ' The root has no parent, so its stored name is the whole basePath. Only the last
                ' segment is exposed, so a basePath ending in \Code gives the Name Code.
                Return IO.Path.GetFileName(MyBase.Name)
            End Get
            Set(value As String)
                'empty : cannot rename code library
            End Set
        End Property

        Public Property Locked() As Boolean
            Get
                Return m_Locked
            End Get
            Set(value As Boolean)
                m_Locked = value
            End Set
        End Property

#End Region

#Region "Events"

        Public Event NodeAdded(ByVal sender As Object, ByVal e As CodeLibraryNodeEventArgs)
        Public Event NodeRemoved(ByVal sender As Object, ByVal e As CodeLibraryNodeEventArgs)

#End Region

#Region "Constructor"

        Shared Sub New()
            Try
                ' If reading either setting throws, the exception is swallowed. Both defaults then
                ' stay in effect, including the one that had not been assigned yet.
                _SnippetFileExtension = Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetOpenExtensions
                _ProjectFileExtension = Braretix.Gpl.Info.Odm.OdmInfo.ProjectOpenExtensions
            Catch ex As Exception
            End Try
        End Sub


        Public Sub New()

        End Sub


        ''' <summary>
        ''' Create a new instance of the CodeLibrary type based on the content of the specified directory.
        ''' </summary>
        ''' <param name="basePath">Local path of the root of the Code Library</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal basePath As String)

            MyBase.New(basePath)

            ' For the root, Path equals basePath because there is no parent to combine it with.
            If Not IO.Directory.Exists(Path) Then
                IO.Directory.CreateDirectory(Path)
            End If

            ParseDirectory(Path, Nodes)

        End Sub

#End Region

#Region "Functions"


        ''' <summary>
        ''' Recursively lists the content of a specified folder and create Snippet and Folder types.
        ''' </summary>
        ''' <param name="path">Name of the path pointing to the folder to list and parse.</param>
        ''' <param name="parentCollection">CodeLibraryNodeCollection to add new CodeLibraryNode onto.</param>
        ''' <remarks></remarks>
        Private Sub ParseDirectory(ByVal path As String, ByVal parentCollection As CodeLibraryNodeCollection)


            ' Subdirectories are added before files, so folders come first in every collection.
            For Each directory As String In IO.Directory.GetDirectories(path)
                Dim folder As New CodeLibraryFolder(IO.Path.GetFileName(directory))
                parentCollection.Add(folder)
                ParseDirectory(directory, folder.Nodes)
            Next

            Dim lstfiles As New List(Of String)

            ' RemoveEmptyEntries drops empty segments, so ".spt;;.sptx" still yields exactly two
            ' patterns.
            Dim tabExtension() As String = _SnippetFileExtension.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

            For Each extension As String In tabExtension
                For Each fileName As String In IO.Directory.GetFiles(path, "*" & extension)
                    ' One file can match several patterns; on Windows, "*.spt" also matches
                    ' ".sptx" files. The lowercased full paths in lstfiles make sure each file is
                    ' added only once per directory.
                    If Not lstfiles.Contains(fileName.ToLower) Then
                        parentCollection.Add(New CodeLibrarySnippetLink(fileName))
                        lstfiles.Add(fileName.ToLower)
                    End If
                Next
            Next


            Dim tabProjectExtension() As String = _ProjectFileExtension.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

            For Each extension As String In tabProjectExtension
                For Each fileName As String In IO.Directory.GetFiles(path, "*" & extension)
                    ' The same list is shared with the snippet pass, so a file already added as a
                    ' snippet is never added again as a project.
                    If Not lstfiles.Contains(fileName.ToLower) Then
                        parentCollection.Add(New CodeLibraryProjectLink(fileName))
                        lstfiles.Add(fileName.ToLower)
                    End If
                Next
            Next

        End Sub


        ''' <summary>
        ''' Refresh the content of the root node.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Refresh()

            ' The tree is rebuilt from scratch rather than merged, so node objects held elsewhere
            ' are no longer part of it after a refresh.
            Nodes.Clear()

            ParseDirectory(Path, Nodes)

        End Sub


        ''' <summary>
        ''' CodeLibraryNode calls this when any node whose CodeLibrary resolves to this root gains a
        ''' child. It passes the child and its direct parent.
        ''' </summary>
        Friend Sub NotifyNodeAdded(ByVal node As CodeLibraryNode, ByVal parentNode As CodeLibraryNode)

            OnNodeAdded(New CodeLibraryNodeEventArgs(node, parentNode, Me))

        End Sub

        Friend Sub NotifyNodeRemoved(ByVal node As CodeLibraryNode, ByVal parentNode As CodeLibraryNode)

            OnNodeRemoved(New CodeLibraryNodeEventArgs(node, parentNode, Me))

        End Sub

#End Region

#Region "Event Handlers"
        Protected Overridable Sub OnNodeAdded(ByVal e As CodeLibraryNodeEventArgs)

            RaiseEvent NodeAdded(Me, e)

        End Sub

        Protected Overridable Sub OnNodeRemoved(ByVal e As CodeLibraryNodeEventArgs)

            RaiseEvent NodeRemoved(Me, e)

        End Sub
#End Region

#Region "Overridden Methods"

        ''' <summary>
        ''' The root keeps its path-based identity, so Rename, Remove and MoveTo are deliberately
        ''' no-ops. The base versions would change its name or detach it from a parent.
        ''' </summary>
        Public Overrides Sub Rename(ByVal newName As String)

            'empty : cannot rename Code Library

        End Sub

        Public Overrides Sub Remove()

            'empty : a folder cannot remove itself

        End Sub

        Public Overrides Sub MoveTo(ByVal newNode As CodeLibraryNode)

            'empty : a folder cannot be moved.

        End Sub

        Public Overrides Function Clone() As CodeLibraryNode

            ' The clone is built from the directory at Path rather than from the existing child
            ' nodes, then Locked is copied onto it.
            Return New CodeLibrary(Path) With {.Locked = Locked}

        End Function

        Public Overrides Function CopyTo(ByVal intoNode As CodeLibraryNode) As CodeLibraryNode

            Dim copy As CodeLibrary = DirectCast(Clone(), CodeLibrary)

            ' The copy is added before the directory copy, so it already has intoNode as its
            ' parent when copy.Path is read on the next line.
            intoNode.Nodes.Add(copy)

            My.Computer.FileSystem.CopyDirectory(Path, copy.Path)

            Return copy

        End Function

#End Region


    End Class


End Namespace
