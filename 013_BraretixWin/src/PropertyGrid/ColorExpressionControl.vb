' Binds a ColorDropDown to a property-grid expression property through BaseExpressionControl,
' naming Color as the value member. ColorChanged and ColorValidated from the picker commit the
' edit and switch the display to value mode. Both are ignored while no property is attached, while
' updates are disabled, before the picker's first click, or when already in value mode.
Namespace PropertyGrid
Public Class ColorExpressionControl
  Inherits BaseExpressionControl

  Public Sub New(grid As VisualHint.SmartPropertyGrid.PropertyGrid)
    MyBase.New(grid)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.Visible = False
    Me.Grid = grid
    Me.EditorControl = Me.ColorDropDown1
    Me.ValueMember = "Color"
  End Sub

  Private Sub ColorDropDown1_Click(sender As Object, e As EventArgs) Handles ColorDropDown1.Click
    ' Until the picker is clicked once, m_FirstClick makes both color handlers ignore changes.
    m_FirstClick = False
  End Sub

  Private Sub ColorDropDown1_ColorChanged(sender As Object, e As EventArgs) Handles ColorDropDown1.ColorChanged
    If IsNothing(Me.ExpressionProperty) OrElse (m_DisableUpdate Or m_FirstClick) Then Return
    If Me.DisplayMode = ExpressionDisplayModes.Value Then Exit Sub
    m_ValueChanged = True
    CommitChanges(True)
    ' After this switch, later ColorChanged events return early until the display mode changes
    ' again.
    Me.DisplayMode = ExpressionDisplayModes.Value
  End Sub

  Private Sub ColorDropDown1_ColorValidated(sender As Object, e As EventArgs) Handles ColorDropDown1.ColorValidated
    If IsNothing(Me.ExpressionProperty) OrElse (m_DisableUpdate Or m_FirstClick) Then Return
    If Me.DisplayMode = ExpressionDisplayModes.Value Then Exit Sub
    Dim newValue As System.Drawing.Color = CType(Me.ColorDropDown1.Color, Global.System.Drawing.Color)

    m_ValueChanged = True
    ' Once ValueInvalid is set, later validations store the value without checking or warning
    ' again.
    If Me.ValueInvalid = False Then
      ' CInt prevents Byte overflow, since the four channels can sum to 1020. A non-empty all-zero
      ' color warns once; ValueInvalid stops repeats, and the value is still stored unless the
      ' warning is cancelled.
      If newValue.IsEmpty = False And (CInt(newValue.A) + newValue.R + newValue.G + newValue.B) = 0 Then
        If MessageBox.Show(String.Format("Invalid '{1}' value.{0}The color '{2}' is not a known color.", vbNewLine, ExpressionProperty.Name, newValue.Name), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then Exit Sub
        ' The warning is skipped and the value is stored for any color that is empty or has a
        ' non-zero channel.
        Me.Grid.Validate()
        Me.ValueInvalid = True
      End If
    End If
    Me.ExpressionProperty.Value = newValue

    CommitChanges(True)
    Me.DisplayMode = ExpressionDisplayModes.Value
  End Sub

  Private Sub ColorExpressionControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
    ' Keeps the picker's drop-down as wide as this control; PositionDropDownHolder applies it
    ' because it is positive.
    Me.ColorDropDown1.DropDownWidth = Me.Width
  End Sub

  Public Overrides Function GetExpressionFromValueEditor() As String
    ' Wraps the color's name in double quotes, e.g. Red gives "Red".
    Return String.Format("""{0}""", Me.ColorDropDown1.Color.Name)

  End Function

  Public Overrides Function GetValueFromValueEditor() As Object
    Return Me.ColorDropDown1.Color
  End Function


End Class
End Namespace
