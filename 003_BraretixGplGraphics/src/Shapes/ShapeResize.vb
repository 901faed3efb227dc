' Turns a mouse drag into resize amounts for each side, in unzoomed units, and fills only the
' sides named by the mouse action flags.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Shapes
    Public Class ShapeResize
        Public Property DeltaWest() As Single
        Public Property DeltaEast() As Single
        Public Property DeltaNorth() As Single
        Public Property DeltaSouth() As Single
        Public Property Action() As Edit.Enums.MouseActions
        Public Property Manager() As Edit.GlobalManager

        Public Sub New(ByVal manager As Edit.GlobalManager, ByVal downPoint As Point, ByVal e As MouseEventArgs, ByVal action As Edit.Enums.MouseActions)
            Me.Manager = manager
            SetParameters(e, downPoint, action)
        End Sub

        ''' <summary>
        ''' The screen offset from downPoint is snapped by GetZoomSnapValue and divided by Percent;
        ''' a snapped offset of 30 at Percent 1.5 gives 20. All four deltas are reset first. Left
        ''' takes precedence over right and top over bottom, so at most one horizontal and one
        ''' vertical delta is nonzero.
        ''' </summary>
        Public Sub SetParameters(ByVal e As MouseEventArgs, ByVal downPoint As Point, ByVal action As Edit.Enums.MouseActions)
            Dim dx As Single = Manager.PointManager.GetZoomSnapValue(e.X - downPoint.X) / Manager.Percent
            Dim dy As Single = Manager.PointManager.GetZoomSnapValue(e.Y - downPoint.Y) / Manager.Percent
            ResetValues()
            If (action And Edit.Enums.MouseActions.LeftBorderSelected) > 0 Then
                ' Change on left side.
                DeltaWest = dx
            ElseIf (action And Edit.Enums.MouseActions.RightBorderSelected) > 0 Then
                ' Change on the right side.
                DeltaEast = dx
            End If

            If (action And Edit.Enums.MouseActions.TopBorderSelected) > 0 Then
                ' Change on the top side.
                DeltaNorth = dy
            ElseIf (action And Edit.Enums.MouseActions.BottomBorderSelected) > 0 Then
                ' Change on the bottom side.
                DeltaSouth = dy
            End If
        End Sub

        Private Sub ResetValues()
            DeltaSouth = 0.0F
            DeltaNorth = 0.0F
            DeltaWest = 0.0F
            DeltaEast = 0.0F
        End Sub
    End Class
End Namespace
