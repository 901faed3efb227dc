' Represents an explorer-bar group node, whose only allowed children are explorer-bar items nodes.
' Any other child type is rejected by throwing from the Inserting hook that GenericLayoutNode
' wires up. EnsureIntegrity gives an empty group one items node and then lets that child fill
' itself in turn.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    <XmlElementName("ExplorerBarGroupNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutExplorerBarGroupNode
        Inherits GenericLayoutNode

        ''' <summary>
        ''' This is a deferred filter over ChildNodes.
        ''' </summary>
        Public ReadOnly Property ExplorerBarItems As IEnumerable(Of DefaultLayoutExplorerBarItemsNode)
            Get
                Return ChildNodes.OfType(Of DefaultLayoutExplorerBarItemsNode)()
            End Get
        End Property

        Protected Overrides ReadOnly Property ImageName As String
            Get
                Return "LayoutDocument"
            End Get
        End Property

        Protected Overrides ReadOnly Property DisplayName As String
            Get
                ' The display name is fixed, so every group shows "Layout" whatever its Name.
                Return "Layout"
            End Get
        End Property

        Public Sub New()
            Me.New("Explorer Group")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            ' Rejection is signalled by throwing rather than by setting a cancel flag on the event
            ' arguments.
            If Not CanInsertChildNode(e.Element) Then
                Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
            End If
        End Sub

        ''' <summary>
        ''' Only DefaultLayoutExplorerBarItemsNode instances are accepted.
        ''' </summary>
        Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            If TypeOf childToInsert Is DefaultLayoutExplorerBarItemsNode Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Sub EnsureIntegrity()
            MyBase.EnsureIntegrity()

            ' The seeding happens only when the group has no children. A group that already has
            ' children is not changed here.
            If ChildNodes.Count = 0 Then
                Dim explorerBarItems As New DefaultLayoutExplorerBarItemsNode()
                ChildNodes.Add(explorerBarItems)
                ' The recursive call lets the new items node add its own tab container.
                explorerBarItems.EnsureIntegrity()
            End If
        End Sub
    End Class
End Namespace
