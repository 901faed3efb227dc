' Acts as the root of a tree of T nodes: it owns a TreeNodeCollection of top-level children and
' republishes additions and removals as NodeAdded and NodeRemoved events. Notifications come in
' through the ITreeChanged interface, go to the overridable OnNodeAdded or OnNodeRemoved, and are
' only then raised with the node and its container.
Namespace Collections

	Public Class Tree(Of T As ITreeNode(Of T))
		Implements ITree(Of T)
		Implements ITreeChanged(Of T)

#Region " MEMBRES PROTÉGÉS "

		Protected WithEvents m_ChildNodes As TreeNodeCollection(Of T)

#End Region

#Region " MEMBRES PUBLICS "

		Public Event NodeAdded( _
			ByVal sender As Object, _
			ByVal e As TreeNodeEventArgs(Of T)) Implements ITreeChanged(Of T).NodeAdded

		Public Event NodeRemoved( _
			ByVal sender As Object, _
			ByVal e As TreeNodeEventArgs(Of T)) Implements ITreeChanged(Of T).NodeRemoved

#End Region

#Region " CONSTRUCTEURS "

		Public Sub New()

			MyBase.New()

			Me.m_ChildNodes = New TreeNodeCollection(Of T)(Me)

		End Sub

#End Region

#Region " PROPRIÉTÉS PUBLIQUES "

		Public Overridable ReadOnly Property ChildNodes() As ITreeNodeCollection(Of T) Implements ITree(Of T).ChildNodes
			Get
				Return Me.m_ChildNodes
			End Get
		End Property

#End Region

#Region " MÉTHODES PROTÉGÉES "

		Protected Overridable Sub OnNodeAdded(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))

			RaiseEvent NodeAdded(Me, New TreeNodeEventArgs(Of T)(node, container))

		End Sub

		Protected Overridable Sub OnNodeRemoved(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T))

			RaiseEvent NodeRemoved(Me, New TreeNodeEventArgs(Of T)(node, container))

		End Sub

#End Region

#Region " MÉTHODES EXPLICITES PUBLIQUES EXPLICITES "

		''' <summary>
		''' These are private interface implementations, reachable only through ITreeChanged(Of T);
		''' an override of OnNodeAdded or OnNodeRemoved decides what happens before the event is
		''' raised, or whether it is raised at all.
		''' </summary>
		Private Sub NotifyNodeAdded(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T)) Implements ITreeChanged(Of T).NotifyNodeAdded

			Me.OnNodeAdded(node, container)

		End Sub

		Private Sub NotifyNodeRemoved(ByVal node As ITreeNode(Of T), ByVal container As ITreeNodeContainer(Of T)) Implements ITreeChanged(Of T).NotifyNodeRemoved

			Me.OnNodeRemoved(node, container)

		End Sub

#End Region

	End Class

End Namespace
