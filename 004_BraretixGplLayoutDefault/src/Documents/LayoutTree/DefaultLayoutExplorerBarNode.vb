' Represents the explorer bar itself, whose only allowed children are explorer-bar group nodes.
' Other types are rejected by throwing from the Inserting hook. EnsureIntegrity builds a default
' chain when the bar is empty: bar, then group, then items node, then tab container, with each
' level seeding the next. ImageName is not overridden, so GetImage returns Nothing for this node.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    <XmlElementName("ExplorerBarNode")>
    <BrowseOver(True)>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutExplorerBarNode
        Inherits GenericLayoutNode

        ''' <summary>
        ''' This is a deferred filter over ChildNodes.
        ''' </summary>
        Public ReadOnly Property ExplorerBarGroups As IEnumerable(Of DefaultLayoutExplorerBarGroupNode)
            Get
                Return ChildNodes.OfType(Of DefaultLayoutExplorerBarGroupNode)()
            End Get
        End Property

        Public Sub New()
            Me.New("ExplorerBar")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            ' The hook is registered in GenericLayoutNode's constructor, so it runs on every
            ' insertion into ChildNodes.
            If Not CanInsertChildNode(e.Element) Then
                Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
            End If
        End Sub

        Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            If TypeOf childToInsert Is DefaultLayoutExplorerBarGroupNode Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Sub EnsureIntegrity()
            MyBase.EnsureIntegrity()

            ' The seeding happens only when the bar is empty. Existing groups are not checked
            ' further here.
            If ChildNodes.Count = 0 Then
                Dim newExplorerBarGroup As New DefaultLayoutExplorerBarGroupNode()
                ChildNodes.Add(newExplorerBarGroup)
                ' Calling EnsureIntegrity on the new group seeds its items node and, through that,
                ' a tab container.
                newExplorerBarGroup.EnsureIntegrity()
            End If
        End Sub
    End Class
End Namespace
