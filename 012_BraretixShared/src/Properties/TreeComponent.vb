' Provides a tree of property-backed components: TreeComponent is the top-level container and
' TreeNodeComponent the base for its nodes. Both keep their children in a
' TreeNodeComponentCollection held in a read-only GenericProperty. When that property's value is
' replaced, the old collection's owner is cleared and the new one's is set to the holder. Nodes
' learn their tree and parent through the interface-only SetTree and SetParentNode. The tree
' raises its own events when told of nodes being added, removed or about to be added, and when a
' node forwards one of its property changes, so one subscriber can watch the whole tree.
Imports Braretix.Shared.Collections

Namespace Properties

<Serializable()>
Public Class TreeComponent(Of T As {ITreeNode(Of T), IObjectPropertyContainer})
    Inherits Component
    Implements ITree(Of T)
    Implements ITreeChanged(Of T)

    Public Sub New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Event NodeAdded(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of T)) Implements ITreeChanged(Of T).NodeAdded
    Public Event NodeRemoved(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of T)) Implements ITreeChanged(Of T).NodeRemoved

    Public Event NodePropertyChanged(ByVal sender As Object, ByVal e As TreeNodePropertyChangedEventArgs(Of T))

    ''' <summary>
    ''' Raised before a node goes into one of the tree's child lists; a handler may cancel the add.
    ''' </summary>
    Public Event NodeAdding(ByVal sender As Object, ByVal e As AddingTreeNodeEventArgs(Of T))

    <ReadOnlyProperty(True)>
    Public Overridable ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of T))
        Get
            ' Returns the entry InitializeProperties adds under this name, so it has a value only
            ' after initialization.
            Return Me.Properties("ChildNodesProp")
        End Get
    End Property

    Public Overridable ReadOnly Property ChildNodes As ITreeNodeCollection(Of T) Implements ITreeNodeContainer(Of T).ChildNodes
        Get
            Return ChildNodesProp.Value
        End Get
    End Property

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' The initial collection is created with this tree as its owner; Save runs after the
        ' property exists, so it covers the child list.
        AddProperty(New GenericProperty(Of TreeNodeComponentCollection(Of T))(Me, "ChildNodesProp", New TreeNodeComponentCollection(Of T)(Me)))

        Save()
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        ' The root of the event chain is inspected, so a replacement of the child list is acted on
        ' even when this event was raised in response to it. The old collection loses its owner
        ' and the new one gets this tree, keeping a collection's owner in step with the component
        ' holding it.
        If e.RootEvent.Property Is ChildNodesProp AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            If e.RootEvent.OldValue IsNot Nothing Then
                DirectCast(e.RootEvent.OldValue, TreeNodeComponentCollection(Of T)).SetOwner(Nothing)
            End If

            If e.RootEvent.NewValue IsNot Nothing Then
                DirectCast(e.RootEvent.NewValue, TreeNodeComponentCollection(Of T)).SetOwner(Me)
            End If
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub ITreeChanged_NotifyNodeAdded(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T)) Implements ITreeChanged(Of T).NotifyNodeAdded
        ' Forwards the interface call to an overridable hook, so subclasses can change what
        ' happens before NodeAdded is raised.
        OnNodeAdded(node, container)
    End Sub

    Protected Overridable Sub OnNodeAdded(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))
        RaiseEvent NodeAdded(Me, New TreeNodeEventArgs(Of T)(node, container))
    End Sub

    Private Sub ITreeChanged_NotifyNodeRemoved(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T)) Implements ITreeChanged(Of T).NotifyNodeRemoved
        ' Same forwarding as for added nodes, here for NodeRemoved.
        OnNodeRemoved(node, container)
    End Sub

    Protected Overridable Sub OnNodeRemoved(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))
        RaiseEvent NodeRemoved(Me, New TreeNodeEventArgs(Of T)(node, container))
    End Sub

    ''' <summary>
    ''' Called by TreeNodeComponentCollection before the node is inserted; False when a handler cancelled.
    ''' </summary>
    Public Function NotifyNodeAdding(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T)) As Boolean
        Dim e As New AddingTreeNodeEventArgs(Of T)(node, container)
        ' All handlers share one args object, so any one of them setting Cancel blocks the add.
        RaiseEvent NodeAdding(Me, e)
        Return Not e.Cancel
    End Function

    ''' <summary>
    ''' TreeNodeComponent calls this to pass its own property changes up to the tree, paired with
    ''' the node that owns them.
    ''' </summary>
    Public Sub NotifyNodePropertyChanged(ByVal node As ITreeNode(Of T), ByVal changedEvent As PropertyValueChangedEventArgs)
        OnNodePropertyChanged(node, changedEvent)
    End Sub

    Private Sub OnNodePropertyChanged(ByVal node As ITreeNode(Of T), ByVal changedEvent As PropertyValueChangedEventArgs)
        RaiseEvent NodePropertyChanged(Me, New TreeNodePropertyChangedEventArgs(Of T)(node, changedEvent))
    End Sub


End Class

''' <summary>
''' Base for nodes. It holds its own child list like the tree does and keeps its tree and parent
''' node in fields set through ITreeNode. It forwards the changes it originates to the tree. The
''' OnChildNode, OnTreeChanged and OnParentNodeChanged hooks are empty, so subclasses override only
''' what they need.
''' </summary>
<Serializable()>
Public MustInherit Class TreeNodeComponent(Of T As {ITreeNode(Of T), IObjectPropertyContainer})
    Inherits Component
    Implements ITreeNode(Of T)

    Public Sub New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' A node is owned by its parent container.
    ''' </summary>
    Protected Overrides ReadOnly Property IOwnedObject_Owner As Object
        Get
            Return Me.ParentContainer
        End Get
    End Property

    <ReadOnlyProperty(True)>
    Public Overridable ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of T))
        Get
            Return Me.Properties("ChildNodesProp")
        End Get
    End Property

    ''' <summary>
    ''' Walks ParentNode recursively to the topmost node; the tree itself is never returned, and a
    ''' node placed directly in the tree is its own root.
    ''' </summary>
    Public Overridable ReadOnly Property RootNode As ITreeNode(Of T) Implements ITreeNode(Of T).RootNode
        Get
            If ParentNode Is Nothing Then
                Return Me
            End If

            Return ParentNode.RootNode
        End Get
    End Property

    Public Overridable ReadOnly Property ChildNodes As ITreeNodeCollection(Of T) Implements ITreeNodeContainer(Of T).ChildNodes
        Get
            Return ChildNodesProp.Value
        End Get
    End Property

    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        AddProperty(New GenericProperty(Of TreeNodeComponentCollection(Of T))(Me, "ChildNodesProp", New TreeNodeComponentCollection(Of T)(Me)))
        ' Unlike the tree, a node subscribes to its initial child list here, because
        ' OnPropertyChanged only re-subscribes when the list is later replaced.
        AttachChildNodes(Nothing, ChildNodesProp.Value)

        Save()
    End Sub

    ''' <summary>
    ''' Routes the child list's events to the OnChildNode hooks; only the list the property holds is followed.
    ''' </summary>
    Private Sub AttachChildNodes(ByVal oldNodes As TreeNodeComponentCollection(Of T), ByVal newNodes As TreeNodeComponentCollection(Of T))
        ' Unsubscribing from the old list first keeps a replaced collection from still driving
        ' this node's hooks.
        If oldNodes IsNot Nothing Then
            RemoveHandler oldNodes.Inserting, AddressOf OnChildNodeAdding
            RemoveHandler oldNodes.Inserted, AddressOf OnChildNodeAdded
            RemoveHandler oldNodes.Removed, AddressOf OnChildNodeRemoved
        End If
        If newNodes IsNot Nothing Then
            AddHandler newNodes.Inserting, AddressOf OnChildNodeAdding
            AddHandler newNodes.Inserted, AddressOf OnChildNodeAdded
            AddHandler newNodes.Removed, AddressOf OnChildNodeRemoved
        End If
    End Sub

    Protected Overridable Sub OnChildNodeAdding(ByVal sender As Object, ByVal e As CancelPowerListEventArgs(Of T))
    End Sub

    Protected Overridable Sub OnChildNodeAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))
    End Sub

    Protected Overridable Sub OnChildNodeRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))
    End Sub

    ''' <summary>
    ''' Walks forward from the chain's root to the first event whose property belongs to any
    ''' TreeNodeComponent(Of T) and answers whether that node is this one. When one change produces
    ''' chained events on several nodes, only the node where it started reports it to the tree. If
    ''' no event in the chain belongs to a node, the result is False.
    ''' </summary>
    Private Function IsNodePropertyChangedOwner(e As PropertyValueChangedEventArgs)
        Dim currentEvent As PropertyValueChangedEventArgs = e.RootEvent

        While currentEvent IsNot Nothing
            If TypeOf currentEvent.Property.Owner Is TreeNodeComponent(Of T) Then
                Return currentEvent.Property.Owner Is Me
            End If

            currentEvent = currentEvent.NextEvent
        End While

        Return False
    End Function

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        ' Same child-list re-owning as in TreeComponent, plus moving this node's subscriptions
        ' from the old list to the new one.
        If e.RootEvent.Property Is ChildNodesProp AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            If e.RootEvent.OldValue IsNot Nothing Then
                DirectCast(e.RootEvent.OldValue, TreeNodeComponentCollection(Of T)).SetOwner(Nothing)
            End If

            If e.RootEvent.NewValue IsNot Nothing Then
                DirectCast(e.RootEvent.NewValue, TreeNodeComponentCollection(Of T)).SetOwner(Me)
            End If
            AttachChildNodes(e.RootEvent.OldValue, e.RootEvent.NewValue)
        End If

        ' Forwards only while the node is in a tree and only for changes that started on this
        ' node. Tree must be a TreeComponent(Of T), since NotifyNodePropertyChanged is not part of
        ' ITree.
        If Not Me.Tree Is Nothing AndAlso IsNodePropertyChangedOwner(e) Then
            DirectCast(Me.Tree, TreeComponent(Of T)).NotifyNodePropertyChanged(Me, e)
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

    Public Overridable ReadOnly Property ParentContainer As ITreeNodeContainer(Of T) Implements ITreeNode(Of T).ParentContainer
        Get
            ' A parent node takes precedence over the tree; a top-level node's container is the
            ' tree, and a detached node has none, which also makes IOwnedObject_Owner Nothing.
            If Me.ParentNode IsNot Nothing Then
                Return Me.ParentNode
            ElseIf Not Me.Tree Is Nothing Then
                Return Tree
            End If

            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property Tree As ITree(Of T) Implements ITreeNode(Of T).Tree
        Get
            Return m_Tree
        End Get
    End Property

    Private Sub ITreeNode_SetTree(ByVal tree As ITree(Of T)) Implements ITreeNode(Of T).SetTree
        ' The field is updated before the hook runs, so overrides see the new Tree; assigning the
        ' same tree again does not call the hook.
        Dim oldTree As ITree(Of T) = m_Tree
        m_Tree = tree
        If oldTree IsNot tree Then Me.OnTreeChanged(oldTree, tree)
    End Sub

    Protected Overridable Sub OnTreeChanged(ByVal oldTree As ITree(Of T), ByVal newTree As ITree(Of T))
    End Sub

    Public Overridable ReadOnly Property ParentNode As ITreeNode(Of T) Implements ITreeNode(Of T).ParentNode
        Get
            Return m_ParentNode
        End Get
    End Property

    Private Sub ITreeNode_SetParentNode(ByVal node As ITreeNode(Of T)) Implements ITreeNode(Of T).SetParentNode
        ' Same pattern as SetTree: the field is updated first, and the hook runs only when the
        ' parent reference changes.
        Dim oldParent As ITreeNode(Of T) = m_ParentNode
        m_ParentNode = node
        If oldParent IsNot node Then Me.OnParentNodeChanged(oldParent, node)
    End Sub

    Protected Overridable Sub OnParentNodeChanged(ByVal oldParent As ITreeNode(Of T), ByVal newParent As ITreeNode(Of T))
    End Sub

    Private m_Tree As ITree(Of T)
    Private m_ParentNode As ITreeNode(Of T)

    Public Overridable ReadOnly Property IsRoot As Boolean Implements ITreeNode(Of T).IsRoot
        Get
            ' Checks ParentNode only, so nodes placed directly in the tree are also roots.
            Return ParentNode Is Nothing
        End Get
    End Property

    Public Sub Remove() Implements ITreeNode(Of T).Remove
        ' Removes this node from whichever child list holds it, the parent node's or the tree's; a
        ' node with no container is left alone.
        If ParentContainer IsNot Nothing Then
            ParentContainer.ChildNodes.Remove(DirectCast(CObj(Me), T))
        End If
    End Sub
End Class

End Namespace
