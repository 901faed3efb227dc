' A tree node that holds only a name it stores itself, together with its children, and shows a
' folder icon unless another image is available.
Imports Braretix.Network.Win.Runtime

Namespace ObjectTree
Public Class DisplayableObjectGroup
  Inherits DisplayableObject

  Private m_DisplayName As String

  Public Overrides ReadOnly Property DisplayName As String
    Get
      Return m_DisplayName
    End Get
  End Property

  Public Overrides Property Image As System.Drawing.Image
    Get
      ' An explicitly set image, or the result of InternalGetImage, is used first. Only when both
      ' give Nothing is the Folder resource image returned.
      Return If(MyBase.Image, CType(ResourceImageManager.GetResourceImage("Folder"), System.Drawing.Image))
    End Get
    Set(value As System.Drawing.Image)
      MyBase.Image = value
    End Set
  End Property

  Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String)
    MyBase.New(parent)
    m_DisplayName = displayName
  End Sub

  Public Sub SetDisplayName(ByVal name As String)
    m_DisplayName = name
    ' The manager is told after the name changes, and only while one is reachable.
    If TreeManager IsNot Nothing Then TreeManager.NotifyObjectChanged(Me)
  End Sub

End Class
End Namespace
