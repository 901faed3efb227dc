' Styles an Infragistics UltraExplorerBar as an Outlook navigation pane and keeps each group's
' header images in step with whether that group is expanded. The constructor reads only BackColor,
' ForeColor and BackGradientStyle from the three given managers and builds new
' UltraAppearanceWithBorderManager objects for normal, selected and hot-tracked states. Execute
' applies these to the bar, its group headers and its items, and gives all groups the collapsed
' images as a default. It then subscribes to GroupExpanded and GroupCollapsed, whose handlers swap
' one group's images between the "Expanded" and "Collapsed" families from Images.
Imports Infragistics.Win
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinExplorerBar

Public Class UltraExplorerBarAppearancesManager
    Inherits Action

    Public Sub New(app As UltraAppearanceManager, selectedApp As UltraAppearanceManager, hotTrackApp As UltraAppearanceManager, images As Dictionary(Of String, Bitmap))
        Appearance = New UltraAppearanceWithBorderManager(app.BackColor, app.ForeColor, app.BackGradientStyle)
        SelectedAppearance = New UltraAppearanceWithBorderManager(selectedApp.BackColor, selectedApp.ForeColor, selectedApp.BackGradientStyle)
        HotTrackAppearance = New UltraAppearanceWithBorderManager(hotTrackApp.BackColor, hotTrackApp.ForeColor, hotTrackApp.BackGradientStyle)
        Me.Images = images
    End Sub

    Public Property DisplayStyle As UltraTreeDisplayStyle = UltraTreeDisplayStyle.WindowsVista
    Public Property FullRowSelect As Boolean = True
    Public Property ShowLines As Boolean = False
    Public Property ShowRootLines As Boolean = False
    Public Property ShowExpansionIndicator As Boolean = True
    Public Property BorderStyleNode As UIElementBorderStyle = UIElementBorderStyle.None

    Public Appearance As UltraAppearanceManager
    Public SelectedAppearance As UltraAppearanceManager
    Public HotTrackAppearance As UltraAppearanceManager
    ''' <summary>
    ''' Header images keyed by state name; it must hold the six keys read by Expanding and
    ''' Collapsing, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Images As Dictionary(Of String, Bitmap)

    ''' <summary>
    ''' Does nothing unless value is an UltraExplorerBar. An exception from any styling step is
    ''' logged and swallowed, so the steps after the failing one are skipped for that call.
    ''' </summary>
    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        If Not value Is Nothing AndAlso TypeOf value Is UltraExplorerBar Then
            Dim expbar As UltraExplorerBar = CType(value, UltraExplorerBar)

            Try
                expbar.Style = UltraExplorerBarStyle.OutlookNavigationPane
                Appearance.Execute(expbar.Appearance)
                ' Set after Appearance.Execute so that gray is the border color left on the bar.
                expbar.Appearance.BorderColor = Color.Gray
                expbar.ItemSettings.Indent = 20
                ' The built-in indicator is turned off; the header images set by Collapsing and
                ' Expanding show the expansion state instead.
                expbar.GroupSettings.ShowExpansionIndicator = DefaultableBoolean.False

                ' Groups
                Collapsing(expbar.GroupSettings)

                ' Collapsing runs just before this on the bar-wide GroupSettings, so every group
                ' starts with the collapsed images until an event sets that group's own settings.
                expbar.GroupSettings.HeaderButtonStyle = UIElementButtonStyle.Office2010ToolbarButton

                expbar.GroupSettings.AppearancesSmall.HeaderAppearance.BorderColor = Color.White
                expbar.GroupSettings.AppearancesSmall.HeaderAppearance.FontData.Name = "Calibri"
                expbar.GroupSettings.AppearancesSmall.HeaderAppearance.FontData.SizeInPoints = 11
                expbar.GroupSettings.AppearancesSmall.HeaderAppearance.FontData.Bold = DefaultableBoolean.True

                ' HasAppearance lets the group body appearance be skipped when none has been set,
                ' rather than styling it unconditionally.
                If expbar.GroupSettings.AppearancesSmall.HasAppearance Then
                    Appearance.Execute(expbar.GroupSettings.AppearancesSmall.Appearance)
                End If

                Appearance.Execute(expbar.GroupSettings.AppearancesSmall.HeaderAppearance)
                ' Active and selected headers share the selected colors, while the hot-track and
                ' navigation pane headers share the hot-track colors.
                SelectedAppearance.Execute(expbar.GroupSettings.AppearancesSmall.ActiveHeaderAppearance)
                HotTrackAppearance.Execute(expbar.GroupSettings.AppearancesSmall.HeaderHotTrackAppearance)
                SelectedAppearance.Execute(expbar.GroupSettings.AppearancesSmall.SelectedHeaderAppearance)
                HotTrackAppearance.Execute(expbar.GroupSettings.AppearancesSmall.NavigationPaneHeaderAppearance)

                SelectedAppearance.Execute(expbar.ItemSettings.AppearancesSmall.ActiveAppearance)
                Appearance.Execute(expbar.ItemSettings.AppearancesSmall.Appearance)
                HotTrackAppearance.Execute(expbar.ItemSettings.AppearancesSmall.HotTrackAppearance)

                ' Each Execute detaches these handlers first, so they are attached only once.
                RemoveHandler expbar.GroupExpanded, AddressOf ultraExplorerBar1_NavigationPaneExpanding
                RemoveHandler expbar.GroupCollapsed, AddressOf ultraExplorerBar1_NavigationPaneCollapsing
                AddHandler expbar.GroupExpanded, AddressOf ultraExplorerBar1_NavigationPaneExpanding
                AddHandler expbar.GroupCollapsed, AddressOf ultraExplorerBar1_NavigationPaneCollapsing

            Catch ex As Exception
                ' Failures go to the "GfxSkin" logger at Debug level only; the caller gets no
                ' exception.
                NLog.LogManager.GetLogger("GfxSkin").Debug(ex.ToString())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Wired to GroupExpanded, so it runs after a group opens. It changes e.Group.Settings, which
    ''' affects only that group and not the bar-wide defaults.
    ''' </summary>
    Private Sub ultraExplorerBar1_NavigationPaneExpanding(sender As Object, e As Infragistics.Win.UltraWinExplorerBar.GroupEventArgs)
        Expanding(e.Group.Settings)
    End Sub

    Private Sub ultraExplorerBar1_NavigationPaneCollapsing(sender As Object, e As Infragistics.Win.UltraWinExplorerBar.GroupEventArgs)
        Collapsing(e.Group.Settings)
    End Sub

    ''' <summary>
    ''' Normal, active and hot-track header images get the "Expanded", "SelectedExpanded" and
    ''' "HotTrackExpanded" bitmaps, matching Collapsing's three keys state for state.
    ''' </summary>
    Private Sub Expanding(ByVal settings As UltraExplorerBarGroupSettings)
        settings.AppearancesSmall.HeaderAppearance.Image = Images("Expanded")
        settings.AppearancesSmall.ActiveHeaderAppearance.Image = Images("SelectedExpanded")
        settings.AppearancesSmall.HeaderHotTrackAppearance.Image = Images("HotTrackExpanded")
    End Sub

    ''' <summary>
    ''' Used both for the bar-wide defaults in Execute and for one group in the GroupCollapsed
    ''' handler.
    ''' </summary>
    Private Sub Collapsing(settings As UltraExplorerBarGroupSettings)
        settings.AppearancesSmall.HeaderAppearance.Image = Images("Collapsed")
        settings.AppearancesSmall.ActiveHeaderAppearance.Image = Images("SelectedCollapsed")
        settings.AppearancesSmall.HeaderHotTrackAppearance.Image = Images("HotTrackCollapsed")
    End Sub
End Class
