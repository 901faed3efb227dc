' Defines the tab-sheet node of the layout tree, which accepts only editor-group nodes as
' children. The insert itself is guarded by OnChildInserting, which throws whenever
' CanInsertChildNode refuses the node, so callers asking in advance and the actual insert use one
' and the same test.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    ''' <summary>
    ''' The sheet of a tab: holds the editor groups.
    ''' </summary>
    <XmlElementName("EditorContainerNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutEditorContainerNode
        Inherits GenericLayoutNode

        Public Sub New()
            Me.New("EditorContainer")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            If Not CanInsertChildNode(e.Element) Then
                Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
            End If
        End Sub

        ''' <summary>
        ''' TypeOf also accepts subclasses of DefaultLayoutEditorGroupNode; any other node, an
        ''' editor node included, must go inside a group instead.
        ''' </summary>
        Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            Return TypeOf childToInsert Is DefaultLayoutEditorGroupNode
        End Function
    End Class
End Namespace
