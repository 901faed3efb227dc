''' <summary>
''' A pre-node area element for an UltraTree whose SelectableItem is always Nothing, so it never
''' offers a selectable item.
''' </summary>
Public Class NonSelectablePreNodeAreaUIElement
  Inherits Infragistics.Win.UltraWinTree.PreNodeAreaUIElement

  Public Overrides ReadOnly Property SelectableItem As Infragistics.Shared.ISelectableItem
    Get
      Return Nothing
    End Get
  End Property


  Public Sub New(ByVal parent As Infragistics.Win.UIElement)
    MyBase.New(parent)
  End Sub


End Class
