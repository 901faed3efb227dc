' Restyles an UltraToolbarsManager as an Office2010 ribbon. Execute clears the application menu
' button image and installs ApplicationMenuHeaderFilter as the draw filter. It turns off
' customization and ribbon auto-hide and strips each toolbar's own appearance overrides. It then
' applies the appearance managers to menus, the caption area, the file menu button and the
' application menu's right tool area. ContextualTabExecute and RemoveContextualTabExecute handle a
' ContextualTabGroup by setting the quick access toolbar text to white or back to
' Application.HeadBackColor. Application must be set, because its HeadBackColor and
' BaseApplicationColor are read.
Imports Braretix.Shared.Runtime
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Public Class UltraToolBarsAppearancesManager
    Inherits Action

    Public Property HeadAppearance As UltraAppearanceManager
    Public Property Appearance As UltraAppearanceManager
    Public Property SelectedAppearance As UltraAppearanceManager
    Public Property HotTrackAppearance As UltraAppearanceManager
    Public Property Application As SkinApplication

    Public Sub New(owner As SkinApplication, app As UltraAppearanceManager, selectedApp As UltraAppearanceManager, hotTrackApp As UltraAppearanceManager, headApp As UltraAppearanceManager)
        Application = owner
        Appearance = app
        SelectedAppearance = selectedApp
        HotTrackAppearance = hotTrackApp
        HeadAppearance = headApp
    End Sub

    ''' <summary>
    ''' Only the setup block is inside Try; the appearance steps after End Try run even when the
    ''' setup failed and was logged.
    ''' </summary>
    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        If Not value Is Nothing AndAlso TypeOf value Is UltraToolbarsManager Then
            Dim tbMgr As UltraToolbarsManager = CType(value, UltraToolbarsManager)

            Try
                tbMgr.Ribbon.ApplicationMenuButtonImage = Nothing
                tbMgr.Style = ToolbarStyle.Office2010

                tbMgr.DrawFilter = New ApplicationMenuHeaderFilter()

                tbMgr.ToolbarSettings.AllowCustomize = DefaultableBoolean.False
                tbMgr.Ribbon.AllowAutoHide = DefaultableBoolean.False
                tbMgr.ToolbarSettings.GrabHandleStyle = GrabHandleStyle.Raised

                ' Gives quick access toolbar text the application's head back color;
                ' ContextualTabExecute switches it to white and RemoveContextualTabExecute
                ' restores this value.
                tbMgr.Ribbon.QuickAccessToolbar.Settings.ToolAppearance.ForeColor = Application.HeadBackColor

                Dim toolbarEntry As ToolbarsCollection.ToolbarEnumerator = tbMgr.Toolbars.GetEnumerator()
                While toolbarEntry.MoveNext()
                    Dim toolbar As UltraToolbar = toolbarEntry.Current

                    ' Each toolbar loses its per-toolbar appearance overrides before the
                    ' manager-wide appearances below are applied.
                    ResetToolBarSettings(toolbar)
                End While

                tbMgr.ToolbarSettings.AllowCustomize = DefaultableBoolean.False
                tbMgr.ToolbarSettings.GrabHandleStyle = GrabHandleStyle.Raised

                ' Called with "Tools" and an empty argument array.
                CustomizablePropertyManager.InvokeMethod("Tools", New Object() {})
            Catch ex As Exception
                ' Exceptions from the setup steps are written at Debug level to the "GfxSkin"
                ' logger and not rethrown.
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString())
            End Try

            Appearance.Execute(tbMgr.Appearance)

            ' Menu Settings
            Appearance.Execute(tbMgr.MenuSettings.Appearance)
            Appearance.Execute(tbMgr.MenuSettings.ToolAppearance)
            HotTrackAppearance.Execute(tbMgr.MenuSettings.HotTrackAppearance)

            ' 'Grab' area backcolor.
            HeadAppearance.Execute(tbMgr.Ribbon.CaptionAreaActiveAppearance)
            ' Both the active and inactive caption areas use the head manager, so the caption
            ' looks the same whether or not the form is active.
            HeadAppearance.Execute(tbMgr.Ribbon.CaptionAreaAppearance)

            ' File menu default and hover colors.
            UltraAppearanceManager.ChangeAppearance(tbMgr.Ribbon.FileMenuButtonAppearance, Application.BaseApplicationColor, Color.Black, GradientStyle.VerticalContinuous)
            ' The hover color is ControlPaint.Light of the base application color with 0.35 as the
            ' amount, so hovering shows a lighter shade of the default color. Both states use
            ' black text and a vertical continuous gradient.
            UltraAppearanceManager.ChangeAppearance(tbMgr.Ribbon.FileMenuButtonHotTrackAppearance, ControlPaint.Light(Application.BaseApplicationColor, 0.35F), Color.Black, GradientStyle.VerticalContinuous)

            ' UltraToolbarsManager.Ribbon.ApplicationMenu
            Appearance.Execute(tbMgr.Ribbon.ApplicationMenu.ToolAreaRight.Settings.Appearance)
            ' Only the right tool area of the application menu is styled here.
            Appearance.Execute(tbMgr.Ribbon.ApplicationMenu.ToolAreaRight.Settings.ToolAppearance)
        End If
    End Sub

    ''' <summary>
    ''' Pour chaque outil, imprime dans la console
    ''' la clef de l'outil et donne l'information sur les images 'petite' et 'large'.
    ''' </summary>
    Private Sub PrintToolNames(toolbarsManager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager)
        ' The large-image check and the small/no-image check are independent. A tool with only a
        ' large image prints both "large image" and "no image", and a tool with both images prints
        ' "large image" and "small image".
        Console.WriteLine(String.Format("    "))
        Console.WriteLine(String.Format("    "))
        Dim tool As Infragistics.Win.UltraWinToolbars.ToolEnumerator = toolbarsManager.Tools.GetEnumerator()
        While tool.MoveNext()
            If tool.Current.SharedProps.AppearancesLarge.Appearance.Image IsNot Nothing Then
                Console.WriteLine(String.Format("    Tool {0} : large image", tool.Current.Key))
            End If
            If tool.Current.SharedProps.AppearancesSmall.Appearance.Image IsNot Nothing Then
                Console.WriteLine(String.Format("    Tool {0} : small image", tool.Current.Key))
            Else
                Console.WriteLine(String.Format("    Tool {0} : no image", tool.Current.Key))
            End If
        End While
    End Sub

    ''' <summary>
    ''' Each Has* check limits the reset to appearances that have already been set. Clearing them to
    ''' Nothing lets the manager-level settings show through on that toolbar.
    ''' </summary>
    Private Sub ResetToolBarSettings(toolbar As Infragistics.Win.UltraWinToolbars.UltraToolbar)
        If toolbar.Settings.HasAppearance Then
            toolbar.Settings.Appearance = Nothing
        End If

        If toolbar.Settings.HasToolAppearance Then
            toolbar.Settings.ToolAppearance = Nothing
        End If

        If toolbar.Settings.HasHotTrackAppearance Then
            toolbar.Settings.HotTrackAppearance = Nothing
        End If

        If toolbar.Settings.HasPressedAppearance Then
            toolbar.Settings.PressedAppearance = Nothing
        End If

        If toolbar.Settings.HasDockedAppearance Then
            toolbar.Settings.DockedAppearance = Nothing
        End If

        If toolbar.Settings.HasEditAppearance Then
            toolbar.Settings.EditAppearance = Nothing
        End If

        If toolbar.Settings.HasFloatingAppearance Then
            toolbar.Settings.FloatingAppearance = Nothing
        End If

        toolbar.Settings.AllowCustomize = DefaultableBoolean.False
        toolbar.Settings.GrabHandleStyle = GrabHandleStyle.Raised
    End Sub

    ''' <summary>
    ''' The counterpart of ContextualTabExecute: it sets the quick access toolbar text back to
    ''' Application.HeadBackColor. Input that is not a ContextualTabGroup is ignored.
    ''' </summary>
    Public Sub RemoveContextualTabExecute(value As Object, ParamArray params() As Object)
        Dim group As ContextualTabGroup = TryCast(value, ContextualTabGroup)

        If group IsNot Nothing Then
            group.Ribbon.QuickAccessToolbar.Settings.ToolAppearance.ForeColor = Application.HeadBackColor
        End If
    End Sub
    ''' <summary>
    ''' Ignores input that is not a ContextualTabGroup. It applies the normal manager to the caption
    ''' and all four tab item appearances, then overwrites their fore colors.
    ''' </summary>
    Public Sub ContextualTabExecute(value As Object, ParamArray params() As Object)
        Dim group As ContextualTabGroup = TryCast(value, ContextualTabGroup)

        If group IsNot Nothing Then
            group.Ribbon.QuickAccessToolbar.Settings.ToolAppearance.ForeColor = Color.White

            Appearance.Execute(group.CaptionAppearance)

            Appearance.Execute(group.TabSettings.SelectedAppearance)
            Appearance.Execute(group.TabSettings.HotTrackTabItemAppearance)
            Appearance.Execute(group.TabSettings.HotTrackSelectedTabItemAppearance)
            Appearance.Execute(group.TabSettings.TabItemAppearance)

            ' These fixed RGB fore colors are set after Appearance.Execute, so they replace
            ' whatever fore color the manager wrote. The selected and the two hot-track states
            ' share one color.
            group.TabSettings.SelectedAppearance.ForeColor = Color.FromArgb(62, 102, 163)
            group.TabSettings.HotTrackTabItemAppearance.ForeColor = Color.FromArgb(62, 102, 163)
            group.TabSettings.HotTrackSelectedTabItemAppearance.ForeColor = Color.FromArgb(62, 102, 163)
            ' Unselected, non-hovered tab items get a different fixed color from the selected and
            ' hot-track states.
            group.TabSettings.TabItemAppearance.ForeColor = Color.FromArgb(96, 96, 96)
        End If
    End Sub
End Class
