' Exception that keeps the tree node it concerns and exposes it read-only through Node. Its
' constructors match the usual Exception ones, with the node added first.
Namespace Collections
    Public Class InvalidTreeNodeException(Of T As ITreeNode(Of T))
        Inherits Exception

        Private m_Node As T

        Public ReadOnly Property Node As T
            Get
                Return m_Node
            End Get
        End Property


        ''' <summary>
        ''' With no message given, the base Exception supplies its default message.
        ''' </summary>
        Public Sub New(node As ITreeNode(Of T))
            m_Node = node
        End Sub

        Public Sub New(node As ITreeNode(Of T), message As String)
            MyBase.New(message)
            m_Node = node
        End Sub

        Public Sub New(node As ITreeNode(Of T), message As String, innerException As Exception)
            MyBase.New(message, innerException)
            m_Node = node
        End Sub
    End Class
End Namespace
