' Declares tree-change notification for nodes of type T, with NodeAdded and NodeRemoved events.
' Each event has a Notify method that takes the node and its container. Both handlers receive
' TreeNodeEventArgs(Of T).
#Region "Imports directives"

#End Region

Namespace Collections

	Public Interface ITreeChanged(Of T As ITreeNode(Of T))

#Region "Handles tree changes"
		Delegate Sub NodeRemovedEventHandler(ByVal sender As Object, ByVal e As TreeNodeEventArgs(Of T))
		Event NodeRemoved As NodeRemovedEventHandler
		Sub NotifyNodeRemoved(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))

		Delegate Sub NodeAddedEventHandler(ByVal sender As Object, _
																			 ByVal e As TreeNodeEventArgs(Of T))
		Event NodeAdded As NodeAddedEventHandler
		Sub NotifyNodeAdded(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))
#End Region

	End Interface

End Namespace
