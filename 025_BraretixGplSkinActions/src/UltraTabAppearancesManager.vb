' Styles an UltraTabControl from three appearance managers for the normal, selected and
' hot-tracked states. Execute sets the hot-tracking option and switches an Office2010 style to
' Office2010Backstage. It then applies the managers to the control, client area, header area,
' selected, active and hot-track tab appearances, and to each tab. Every child control found under
' the tab control is painted white, at every depth.
Imports Braretix.Shared
Imports Infragistics.Win.UltraWinTabControl

Public Class UltraTabAppearancesManager
    Inherits Action

    Public Property Appearance As UltraAppearanceManager
    Public Property SelectedAppearance As UltraAppearanceManager
    Public Property HotTrackAppearance As UltraAppearanceManager
    ''' <summary>
    ''' Passed straight to the control's UseHotTracking on each Execute.
    ''' </summary>
    Public Property UseHotTracking As Infragistics.Win.DefaultableBoolean

    Public Sub New(app As UltraAppearanceManager, selectedApp As UltraAppearanceManager, hotTrackApp As UltraAppearanceManager, useHotTracking As Infragistics.Win.DefaultableBoolean)
        Appearance = app
        SelectedAppearance = selectedApp
        HotTrackAppearance = hotTrackApp
        Me.UseHotTracking = useHotTracking
    End Sub

    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        If Not value Is Nothing AndAlso TypeOf value Is UltraTabControl Then
            Dim ctrl As UltraTabControl = CType(value, UltraTabControl)
            ctrl.UseHotTracking = UseHotTracking
            ' Only Office2010 is remapped; any other style is left unchanged.
            If ctrl.Style = UltraTabControlStyle.Office2010 Then
                ctrl.Style = UltraTabControlStyle.Office2010Backstage
            End If
            Appearance.Execute(ctrl.Appearance)
            ' The border color comes from the normal manager's own BorderColor, copied after
            ' Execute.
            ctrl.Appearance.BorderColor = Appearance.BorderColor
            Appearance.Execute(ctrl.ClientAreaAppearance)

            ' Selection de l'onglet
            SelectedAppearance.Execute(ctrl.SelectedTabAppearance)
            HotTrackAppearance.Execute(ctrl.HotTrackAppearance)

            Appearance.Execute(ctrl.TabHeaderAreaAppearance)
            SelectedAppearance.Execute(ctrl.SelectedTabAppearance)
            SelectedAppearance.Execute(ctrl.ActiveTabAppearance)

            ' Whitens the tab control's whole child tree before the per-tab loop.
            ChangeBackColor(ctrl.Controls)

            Dim tabEntry As UltraTabsCollection.TabEnumerator = ctrl.Tabs.GetEnumerator
            While tabEntry.MoveNext
                Dim tab As UltraTab = tabEntry.Current

                Appearance.Execute(tab.Appearance)
                ' Runs once for each tab in the collection, on the controls of tab.TabControl.
                ChangeBackColor(tab.TabControl.Controls)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Sets White on every control, containers included, then recurses. An exception from one
    ''' control's BackColor setter is ignored, so its siblings and its children are still processed.
    ''' </summary>
    Private Sub ChangeBackColor(controls As Control.ControlCollection)
        For Each control As Control In controls
            Try
                control.BackColor = Color.White
            Catch ex As Exception
            End Try

            If control.Controls.Count > 0 Then
                ChangeBackColor(control.Controls)
            End If
        Next
    End Sub
End Class
