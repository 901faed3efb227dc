' Carries a node together with the container it is reported against; the constructor sets both,
' and either can be replaced later through its setter.
Namespace Collections
    Public Class TreeNodeEventArgs(Of T As ITreeNode(Of T))
        Private m_Node As ITreeNode(Of T)
        Private m_Container As ITreeNodeContainer(Of T)

        Public Property Node As ITreeNode(Of T)
            Get
                Return m_Node
            End Get

            Set(value As ITreeNode(Of T))
                m_Node = value
            End Set
        End Property

        Public Property Container As ITreeNodeContainer(Of T)
            Get
                Return m_Container
            End Get

            Set(value As ITreeNodeContainer(Of T))
                m_Container = value
            End Set
        End Property

        ''' <summary>
        ''' Does no checks, so either argument may be Nothing.
        ''' </summary>
        Public Sub New(node As ITreeNode(Of T), container As ITreeNodeContainer(Of T))
            m_Node = node
            m_Container = container
        End Sub
    End Class
End Namespace
