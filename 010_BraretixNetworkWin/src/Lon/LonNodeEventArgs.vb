Namespace Lon

    ''' <summary>
    ''' Provides data for events concerning a tree node.
    ''' </summary>
    Public Class LonNodeEventArgs
        Inherits System.EventArgs

#Region "Fields"
        Private m_TreeNode As TreeNode
#End Region '/Fields

#Region "Properties"

        ''' <summary>
        ''' The Tag of the event's node, or Nothing when the event carries no node.
        ''' </summary>
        Public ReadOnly Property LonObject() As Object
            Get
                If (Me.m_TreeNode Is Nothing) Then
                    Return Nothing
                End If
                Return Me.m_TreeNode.Tag
            End Get
        End Property

        ''' <summary>
        ''' The Tag of the node's parent, or Nothing for a root node or when the event carries no
        ''' node.
        ''' </summary>
        Public ReadOnly Property ParentLonObject() As Object
            Get
                If (Me.m_TreeNode Is Nothing) OrElse (Me.m_TreeNode.Parent Is Nothing) Then
                    Return Nothing
                End If
                Return Me.m_TreeNode.Parent.Tag
            End Get
        End Property

        ''' <summary>
        ''' Gets the tree node concerned by the event.
        ''' </summary>
        ''' <value>The tree node, or <see langword="null"/>.</value>
        Public ReadOnly Property TreeNode() As TreeNode
            Get
                Return Me.m_TreeNode
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Creates a new instance of the <see cref="LonNodeEventArgs"/> class.
        ''' </summary>
        Public Sub New(node As TreeNode)
            MyBase.New()
            ' Nothing is accepted here, and both properties above check for it.
            Me.m_TreeNode = node
        End Sub

#End Region

    End Class

End Namespace
