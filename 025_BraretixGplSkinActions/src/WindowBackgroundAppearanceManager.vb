''' <summary>
''' An Action that paints one back color over a control and its descendants. UltraPanel and
''' UltraGroupBox get the color in their Appearance with the gradient off, and group boxes also
''' switch to the Office2007 view style. Standard Panel and GroupBox get BackColor. Other controls
''' are left unchanged but still searched for children.
''' </summary>
Public Class WindowBackgroundAppearanceManager
  Inherits Action

#Region "Propriétés Publiques"

  Public Property BackColor As Color

#End Region


#Region "Methodes Publiques"

  'Constructeur
  Public Sub New(ByVal backColor As Color)

    '---------------------------------------------------------------------------------
    '   Variable initialisation
    Me.BackColor = backColor

  End Sub

  Public Overrides Sub Execute(ByVal value As Object, ByVal ParamArray params() As Object)
    ' value must be a Control; anything else makes the cast throw.
    ChangeBackgroundColor(CType(value, Control), Me.BackColor)
  End Sub

  Private Sub ChangeBackgroundColor(ByVal item As Control, ByVal value As Color)

    Try

      ' The UltraPanelClientAreaUnsafe type is matched by name and left unpainted. Errors while
      ' setting colors are caught and ignored, so the walk continues.
      If item.GetType().FullName.Equals("Infragistics.Win.Misc.UltraPanelClientAreaUnsafe") Then
        'ignored
      ElseIf TypeOf item Is Infragistics.Win.Misc.UltraPanel Then
        CType(item, Infragistics.Win.Misc.UltraPanel).Appearance.BackColor = value
        CType(item, Infragistics.Win.Misc.UltraPanel).Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
      ElseIf TypeOf item Is Infragistics.Win.Misc.UltraGroupBox Then
        CType(item, Infragistics.Win.Misc.UltraGroupBox).ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        CType(item, Infragistics.Win.Misc.UltraGroupBox).Appearance.BackColor = value
        CType(item, Infragistics.Win.Misc.UltraGroupBox).Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
      ElseIf TypeOf item Is System.Windows.Forms.Panel OrElse TypeOf item Is System.Windows.Forms.GroupBox Then
        item.BackColor = value
      End If

    Catch ex As Exception
    End Try

    ' Recursion sits outside the Try, so children are visited whichever branch matched, including
    ' the ignored type.
    For Each control As Control In item.Controls
      ChangeBackgroundColor(control, value)
    Next
  End Sub

#End Region

End Class
