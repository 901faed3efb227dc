' Holds the controls that a checkbox drives, and applies each item's action as soon as it is
' inserted so that a new entry matches the current Checked state.
Imports Braretix.Shared.Collections

Public Class CheckBoxControlList : Inherits PowerList(Of CheckBoxlListItem)
  Private m_Checkbox As Controls.CheckBox
  Public Sub New(checkBox As System.Windows.Forms.CheckBox)
    m_Checkbox = checkBox
  End Sub

  Private Sub CheckBoxControlList_Inserting(sender As Object, e As CancelPowerListEventArgs(Of CheckBoxlListItem)) Handles Me.Inserting
    m_Checkbox.SetSingleControl(e.Element)
  End Sub

End Class
