' Represents a menu-item level of the explorer bar, whose only allowed children are tab container
' nodes. Insertions of any other type throw through the Inserting hook. EnsureIntegrity gives an
' empty node one tab container and asks that container to complete itself. DisplayName is not
' overridden, so the tree shows Name, which defaults to "New Menu Item".
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    <XmlElementName("ExplorerBarItemsNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutExplorerBarItemsNode
        Inherits GenericLayoutNode

        ''' <summary>
        ''' This is a deferred filter over ChildNodes.
        ''' </summary>
        Public ReadOnly Property TabContainers As IEnumerable(Of DefaultLayoutTabContainerNode)
            Get
                Return ChildNodes.OfType(Of DefaultLayoutTabContainerNode)()
            End Get
        End Property

        Protected Overrides ReadOnly Property ImageName As String
            Get
                Return "MenuItem"
            End Get
        End Property

        Public Sub New()
            Me.New("New Menu Item")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            ' Throwing here stops a wrong node type from entering ChildNodes.
            If Not CanInsertChildNode(e.Element) Then
                Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
            End If
        End Sub

        Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            If TypeOf childToInsert Is DefaultLayoutTabContainerNode Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Sub EnsureIntegrity()
            MyBase.EnsureIntegrity()

            ' The seeding happens only when the node has no children. An existing child list is
            ' left unchanged.
            If ChildNodes.Count = 0 Then
                Dim newTabContainer As New DefaultLayoutTabContainerNode()
                ' Add raises Inserting, which accepts this type.
                ChildNodes.Add(newTabContainer)
                ' The integrity call continues down to the tab container's own EnsureIntegrity.
                newTabContainer.EnsureIntegrity()
            End If
        End Sub
    End Class
End Namespace
