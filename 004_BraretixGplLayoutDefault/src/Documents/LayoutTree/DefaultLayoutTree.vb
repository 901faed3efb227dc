' Holds the layout tree and moves node-owned files in and out of it. The ExplorerBar and Banner
' accessors look up the first top-level node of their type and, when none exists, create and add
' one, so merely reading them can change the tree. GetFiles walks every node and collects the
' entries of nodes implementing IDefaultLayoutFileEntrySupport into a path-to-bytes map. SetFiles
' wraps such a map as FileEntry objects and hands the whole list to each supporting node, which
' picks out its own file.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    ''' <summary>
    ''' The layout document's tree: its top node is the explorer bar. Files held by nodes (images)
    ''' are gathered and handed back by their path.
    ''' </summary>
    <XmlElementName("LayoutTree")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutTree
        Inherits TreeComponent(Of IDefaultLayoutTreeNode)

        Public ReadOnly Property ExplorerBar As DefaultLayoutExplorerBarNode
            Get
                Dim bar = ChildNodes.OfType(Of DefaultLayoutExplorerBarNode)().FirstOrDefault()
                If bar Is Nothing Then
                    bar = New DefaultLayoutExplorerBarNode()
                    ' The new bar is added to the tree before EnsureIntegrity runs on it; the
                    ' banner accessor below adds its node without such a call.
                    ChildNodes.Add(bar)
                    bar.EnsureIntegrity()
                End If
                Return bar
            End Get
        End Property

        Public ReadOnly Property Banner As DefaultLayoutBannerNode
            Get
                Dim node = ChildNodes.OfType(Of DefaultLayoutBannerNode)().FirstOrDefault()
                If node Is Nothing Then
                    node = New DefaultLayoutBannerNode()
                    ChildNodes.Add(node)
                End If
                Return node
            End Get
        End Property

        Public Function GetFiles() As Dictionary(Of String, Byte())
            Dim files As New Dictionary(Of String, Byte())
            Me.TraverseNodes(Sub(node)
                                 Dim support = TryCast(node, IDefaultLayoutFileEntrySupport)
                                 If support IsNot Nothing Then
                                     For Each entry In support.ProvideDefaultLayoutFileEntries()
                                         ' Indexer assignment rather than Add: when two nodes
                                         ' report the same path, the node reached later in the
                                         ' traversal wins instead of an exception being thrown.
                                         files(entry.FilePath) = entry.Data
                                     Next
                                 End If
                             End Sub)
            Return files
        End Function

        Public Sub SetFiles(files As Dictionary(Of String, Byte()))
            ' Every supporting node receives the same full list, so each must filter by its own
            ' key; the banner, for example, matches on the file name without extension against its
            ' id.
            Dim entries As New List(Of IDefaultLayoutFileEntry)
            For Each pair In files
                entries.Add(New FileEntry(pair.Key, pair.Value))
            Next
            Me.TraverseNodes(Sub(node)
                                 Dim support = TryCast(node, IDefaultLayoutFileEntrySupport)
                                 If support IsNot Nothing Then
                                     support.RestoreDefaultLayoutFileEntries(entries)
                                 End If
                             End Sub)
        End Sub

        ''' <summary>
        ''' Immutable pair of path and bytes; the byte array is stored as given, not copied.
        ''' </summary>
        Friend Class FileEntry
            Implements IDefaultLayoutFileEntry

            Private ReadOnly m_FilePath As String
            Private ReadOnly m_Data As Byte()

            Public Sub New(filePath As String, data As Byte())
                m_FilePath = filePath
                m_Data = data
            End Sub

            Public ReadOnly Property FilePath As String Implements IDefaultLayoutFileEntry.FilePath
                Get
                    Return m_FilePath
                End Get
            End Property

            Public ReadOnly Property Data As Byte() Implements IDefaultLayoutFileEntry.Data
                Get
                    Return m_Data
                End Get
            End Property
        End Class
    End Class
End Namespace
