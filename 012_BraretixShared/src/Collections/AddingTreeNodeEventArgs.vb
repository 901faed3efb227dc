' Carries a tree node, the container it belongs with, and a Cancel flag for an event about adding
' a node. All three are plain read/write fields with no checks, so a handler can swap the node or
' container as well as set Cancel.
Namespace Collections
    Public Class AddingTreeNodeEventArgs(Of T As ITreeNode(Of T))
        Private m_Node As ITreeNode(Of T)
        Private m_Container As ITreeNodeContainer(Of T)
        ''' <summary>
        ''' Stays False unless set through Cancel, because the constructor does not assign it.
        ''' </summary>
        Private m_Cancel As Boolean


#Region " Properties "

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

        Public Property Cancel As Boolean
            Get
                Return m_Cancel
            End Get
            Set(value As Boolean)
                m_Cancel = value
            End Set
        End Property

#End Region


#Region " Constructor "

        ''' <summary>
        ''' Both arguments are stored as given, including Nothing.
        ''' </summary>
        Public Sub New(node As ITreeNode(Of T), container As ITreeNodeContainer(Of T))
            m_Node = node
            m_Container = container
        End Sub

#End Region

    End Class
End Namespace
