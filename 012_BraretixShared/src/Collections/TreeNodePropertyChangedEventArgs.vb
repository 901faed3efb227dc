' Event data for a change of a property value on a tree node, combining the node with the details
' of the change.
Namespace Collections
    Public Class TreeNodePropertyChangedEventArgs(Of T As ITreeNode(Of T))
        Inherits TreeNodeEventArgs(Of T)

        Private m_ChangedEvent As Properties.PropertyValueChangedEventArgs
        Public ReadOnly Property ChangedEvent As Properties.PropertyValueChangedEventArgs
            Get
                Return m_ChangedEvent
            End Get
        End Property

        Public Sub New(node As ITreeNode(Of T), changedEvent As Properties.PropertyValueChangedEventArgs)
            ' Container is the node's ParentContainer at the moment of construction and does not
            ' follow later moves; node must not be Nothing.
            MyBase.New(node, node.ParentContainer)
            m_ChangedEvent = changedEvent
        End Sub
    End Class
End Namespace
