''' <summary>
''' Pairs one control with the action a checkbox applies to it; the action defaults to None, which
''' changes nothing.
''' </summary>
Public Class CheckBoxlListItem

  Public Sub New()
  End Sub

  Public Property ControlItem() As System.Windows.Forms.Control

  <System.ComponentModel.DefaultValueAttribute(GetType(CheckBoxControlAction), "None")>
  Public Property ControlAction() As CheckBoxControlAction = CheckBoxControlAction.None

End Class
