' Applies one appearance manager to an UltraStatusBar, its default panel appearance and each of
' its panels. For panels that host a control, it copies the bar's resulting back and fore colors
' onto that control and its innermost child controls.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar

Public Class UltraStatusBarAppearancesManager
    Inherits Action

    Public Property HeadAppearance As UltraAppearanceManager

    Public Sub New(app As UltraAppearanceManager)
        HeadAppearance = app
    End Sub

    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        If TypeOf value Is UltraStatusBar Then
            Dim sb As UltraStatusBar = CType(value, UltraStatusBar)

            sb.BorderStylePanel = UIElementBorderStyle.None

            HeadAppearance.Execute(sb.Appearance)
            HeadAppearance.Execute(sb.PanelAppearance)

            ' The colors below are read from sb.Appearance after HeadAppearance.Execute has run on
            ' it, so they are the values the manager applied.
            Dim panelEntry As PanelsEnumerator = sb.Panels.GetEnumerator
            While panelEntry.MoveNext
                Dim panel As UltraStatusPanel = panelEntry.Current

                HeadAppearance.Execute(panel.Appearance)
                If Not panel.Control Is Nothing Then
                    ' The hosted control itself gets only the back color, even when it has
                    ' children.
                    panel.Control.BackColor = sb.Appearance.BackColor
                    ChangeControlsColor(panel.Control.Controls, sb.Appearance.BackColor, sb.Appearance.ForeColor)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Only leaf controls are recolored; a container is descended into but keeps its own colors.
    ''' For example, Panel &gt; GroupBox &gt; Label changes only the Label.
    ''' </summary>
    Private Sub ChangeControlsColor(items As Control.ControlCollection, back As Color, fore As Color)
        For Each control As Control In items
            If control.Controls.Count > 0 Then
                ChangeControlsColor(control.Controls, back, fore)
            Else
                control.BackColor = back
                control.ForeColor = fore
            End If
        Next
    End Sub
End Class
