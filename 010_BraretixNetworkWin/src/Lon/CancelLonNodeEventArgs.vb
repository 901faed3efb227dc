Namespace Lon

  ''' <summary>
  ''' Allow to cancel action linked to LON node (NOde activated, NOde expanded)
  ''' </summary>
  Public Class CancelLonNodeEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Private m_TreeNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Expansion is allowed unless a handler clears this, separately from Cancel.
    ''' </summary>
    Private m_AllowExpansion As Boolean = True

    ''' <summary>
    ''' Clicked TreeNode tag
    ''' </summary>
    Public ReadOnly Property LonObject As Object
      Get
        If m_TreeNode Is Nothing Then
          Return Nothing
        Else
          Return m_TreeNode.Tag
        End If
      End Get
    End Property


    ''' <summary>
    ''' parent LonObject for the selected node
    ''' </summary>
    Public ReadOnly Property ParentLonObject As Object
      Get
        ' Root nodes have no parent, so this returns Nothing for them as well as when no node was
        ' given.
        If m_TreeNode Is Nothing OrElse m_TreeNode.Parent Is Nothing Then
          Return Nothing
        Else
          Return m_TreeNode.Parent.Tag
        End If
      End Get
    End Property


    Public ReadOnly Property TreeNode As System.Windows.Forms.TreeNode
      Get
        Return m_TreeNode
      End Get
    End Property

    ''' <summary>
    ''' Allow, Disallow expansion
    ''' </summary>
    Public Property AllowExpansion As Boolean
      Get
        Return m_AllowExpansion
      End Get
      Set(value As Boolean)
        m_AllowExpansion = value
      End Set
    End Property

    Public Sub New(treeNode As System.Windows.Forms.TreeNode)
      ' The base constructor leaves Cancel False, so the action proceeds unless a handler sets it.
      MyBase.New()
      m_TreeNode = treeNode
    End Sub

  End Class

End Namespace
