' Declares a tree node that is also a node container, linked up to its parent, its parent
' container, the root and the owning tree. Those links are exposed only as read-only properties.
' The two setters, SetTree and SetParentNode, are hidden from IntelliSense by
' EditorBrowsableState.Never.
Imports System.ComponentModel

Namespace Collections

    Public Interface ITreeNode(Of T As ITreeNode(Of T))
        Inherits ITreeNodeContainer(Of T)

#Region "Indicates the container for referencing service"

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Sub SetTree(ByVal tree As ITree(Of T))

#End Region

#Region "Parent container and child handling"

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Sub SetParentNode(ByVal node As ITreeNode(Of T))

        Sub Remove()

        ReadOnly Property Tree As ITree(Of T)
        ReadOnly Property ParentNode As ITreeNode(Of T)
        ReadOnly Property ParentContainer As ITreeNodeContainer(Of T)
        ReadOnly Property RootNode As ITreeNode(Of T)
        ReadOnly Property IsRoot As Boolean

#End Region

    End Interface
End Namespace
