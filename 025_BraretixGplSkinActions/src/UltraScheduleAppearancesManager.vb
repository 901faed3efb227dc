' Restyles a form that hosts schedule views and turns its toolbars into a ribbon. Execute first
' walks down from the given control and hands each calendar view it reaches to ExecuteAction. It
' then walks the whole form to flatten panel and group box backgrounds, passing each
' Office2007StateButton to OfficeButtonManager and keeping the first dock area's toolbars manager.
' SwitchToRibbon builds a Home tab and an application menu from that manager's tools and then
' clears it. The manager field is the only state shared between steps, so the three calls in
' Execute must run in that order.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Win.Controls

Partial Public Class UltraScheduleAppearancesManager : Inherits Action

#Region "Constructor(s)"

    ''' <summary>
    ''' Each instance gets its own button manager, which ChangeBackgroundColor uses for every state
    ''' button it finds in the form tree.
    ''' </summary>
    Sub New(app As UltraAppearanceManager)
        Me.AppearanceManager = app
        Me.OfficeButtonManager = New Office2007ButtonManager
         
    End Sub

#End Region

#Region "Fields"
    ''' <summary>
    ''' Holds state only for the span of one Execute: it is filled during the background walk, read
    ''' by SwitchToRibbon, and left Nothing afterwards.
    ''' </summary>
    Private _ToolBarsManager As UltraToolbarsManager
#End Region

#Region "Properties"

    Public Property AppearanceManager As UltraAppearanceManager

    ''' <summary>
    ''' Public and settable, so it can be replaced after construction; the background walk uses
    ''' whatever instance is set at the time.
    ''' </summary>
    Public Property OfficeButtonManager As Office2007ButtonManager
#End Region

#Region "Private Properties"

    Private Property ToolBarsManager As UltraToolbarsManager
        Get
            Return Me._ToolBarsManager
        End Get
        Set(ByVal value As UltraToolbarsManager)
            Me._ToolBarsManager = value
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Order matters. ChangeBackgroundColor captures the toolbars manager from the first dock
    ''' area, and without it SwitchToRibbon returns at once. The value must be a Control on a
    ''' form; a form of Nothing makes the child loop in ChangeBackgroundColor throw.
    ''' </summary>
    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        ' Starts from value itself, so only views under value are handed on, while the background
        ' pass on the next line covers the whole form.
        Me.ExecuteRecusive(value)
        ' FindForm climbs to the containing form, so containers outside value are also recoloured
        ' and the toolbars dock area is found wherever it sits on the form.
        Me.ChangeBackgroundColor(DirectCast(value, Control).FindForm, Color.White)
        Me.SwitchToRibbon()
    End Sub

    ''' <summary>
    ''' Depth first. If value is already one of the views, it goes straight to ExecuteAction. For
    ''' example, Form to SplitContainer to SplitterPanel to UltraDayView reaches ExecuteAction after
    ''' three levels of recursion.
    ''' </summary>
    Public Sub ExecuteRecusive(value As Object, ParamArray params As Object())
        ' Recursion stops at the four calendar view types, so their own child controls are
        ' never visited. Any other value must be a Control.
        If Not TypeOf value Is UltraWeekView AndAlso
            Not TypeOf value Is UltraDayView AndAlso
            Not TypeOf value Is UltraMonthViewMulti AndAlso
            Not TypeOf value Is UltraMonthViewSingle Then
            ' A value that is not a Control makes this DirectCast throw an InvalidCastException,
            ' which is not caught here.
            For Each child As Control In DirectCast(value, Control).Controls
                ExecuteRecusive(child, params)
            Next
        Else
            Me.ExecuteAction(value, params)
        End If
    End Sub

#End Region

#Region "Private method"

    ''' <summary>
    ''' Sets a flat background and text colour on eight day view appearances. Selected slots and
    ''' days share a blue with white text, non-working hours use a light grey to set them apart from
    ''' white working hours, and the edit box is pale blue.
    ''' </summary>
    Private Sub DayViewChanges(value As Infragistics.Win.UltraWinSchedule.UltraDayView)
        UltraAppearanceManager.ChangeAppearance(value.Appearance, Color.White, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.AllDayEventAreaAppearance, Color.White, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.EditAppearance, Color.FromArgb(225, 242, 250), Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.SelectedTimeSlotAppearance, Color.FromArgb(0, 114, 198), Color.White, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.SelectedVisibleDayAppearance, Color.FromArgb(0, 114, 198), Color.White, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.NonWorkingHourTimeSlotAppearance, Color.FromArgb(240, 240, 240), Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.TimeSlotDescriptorAppearance, Color.White, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.WorkingHourTimeSlotAppearance, Color.White, Color.Black, Infragistics.Win.GradientStyle.None)
    End Sub

    ''' <summary>
    ''' Same pattern as the day view: each of five month view appearances gets a flat colour, with
    ''' no gradient.
    ''' </summary>
    Private Sub MonthViewChanges(value As UltraMonthViewMulti)
        'Main view
        UltraAppearanceManager.ChangeAppearance(value.Appearance, Color.Orange, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.MonthPopupAppearance, Color.LightBlue, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.MonthScrollButtonAppearance, Color.FromArgb(0, 114, 198), Color.White, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.ScrollButtonAppearance, Color.LightGray, Color.Black, Infragistics.Win.GradientStyle.None)
        UltraAppearanceManager.ChangeAppearance(value.YearScrollButtonAppearance, Color.LightPink, Color.Black, Infragistics.Win.GradientStyle.None)
    End Sub

    ''' <summary>
    ''' Colours only leaves, meaning controls with no children; containers keep their own colours.
    ''' For example, a Panel holding a Label: only the Label changes. A Panel with no children
    ''' counts as a leaf, so it does change.
    ''' </summary>
    Private Sub ChangeControlsColor(items As System.Windows.Forms.Control.ControlCollection, back As System.Drawing.Color, fore As System.Drawing.Color)
        For Each item As Control In items
            If item.Controls.Count > 0 Then
                Me.ChangeControlsColor(item.Controls, back, fore)
            Else
                item.BackColor = back
                item.ForeColor = fore
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pre-order walk. The Try covers only this control's own changes, so a failure on one control
    ''' is swallowed and its children are still visited.
    ''' </summary>
    Private Sub ChangeBackgroundColor(item As System.Windows.Forms.Control, value As Color)
        Try
            ' Only the first dock area found is kept. The field is cleared again at the end of
            ' SwitchToRibbon.
            If TypeOf item Is UltraToolbarsDockArea AndAlso Me.ToolBarsManager Is Nothing Then
                ' Taken from the dock area rather than found on the form, so a form with no dock
                ' area leaves the field Nothing and the ribbon step is skipped.
                Me.ToolBarsManager = DirectCast(item, UltraToolbarsDockArea).ToolbarsManager
            ElseIf TypeOf item Is Office2007StateButton Then
                ' A state button still falls through to the colour checks below; this branch only
                ' adds the button manager call.
                Me.OfficeButtonManager.Execute(item)
            End If
            ' Matched by full type name. Its children are still visited, because the recursion
            ' runs outside this check.
            If Not item.GetType.FullName.Equals("Infragistics.Win.Misc.UltraPanelClientAreaUnsafe") Then
                If TypeOf item Is Infragistics.Win.Misc.UltraPanel Then
                    ' The gradient is cleared as well, so the flat colour is not blended into a
                    ' gradient.
                    DirectCast(item, Infragistics.Win.Misc.UltraPanel).Appearance.BackColor = value
                    DirectCast(item, Infragistics.Win.Misc.UltraPanel).Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                ElseIf TypeOf item Is Infragistics.Win.Misc.UltraGroupBox Then
                    DirectCast(item, Infragistics.Win.Misc.UltraGroupBox).Appearance.BackColor = value
                    DirectCast(item, Infragistics.Win.Misc.UltraGroupBox).Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                ElseIf TypeOf item Is System.Windows.Forms.Panel OrElse
                        TypeOf item Is System.Windows.Forms.GroupBox Then
                    ' Plain WinForms containers have no Appearance object, so the colour goes on
                    ' the control's own BackColor.
                    item.BackColor = value
                End If
            End If
        Catch ex As Exception
        End Try

        ' Outside the Try, so an exception while enumerating or recursing into children does
        ' propagate.
        For Each child As System.Windows.Forms.Control In item.Controls
            Me.ChangeBackgroundColor(child, value)
        Next
    End Sub

    ''' <summary>
    ''' Builds the ribbon from tools already in the manager's collection. Tools("key") is used
    ''' throughout, so each listed key must exist.
    ''' </summary>
    Private Sub SwitchToRibbon()
        ' Nothing when the form had no toolbars dock area.
        If Me.ToolBarsManager Is Nothing Then Return

        Dim ribbonTab As New RibbonTab("Home")
        ribbonTab.Caption = "Home"
        Dim editGroup As New RibbonGroup("Edit")
        ' Large size makes the group's tools use their large images, which SetToolImage and the
        ' shared images below provide.
        editGroup.PreferredToolSize = RibbonToolSize.Large

        ' Relies on every one of these keys existing in the form's tools collection.
        editGroup.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ToolBarsManager.Tools("NewItem"),
                                 ToolBarsManager.Tools("RenameItem"),
                                 ToolBarsManager.Tools("ChangeType"),
                                 ToolBarsManager.Tools("Copy"),
                                 ToolBarsManager.Tools("Paste"),
                                 ToolBarsManager.Tools("Delete")})
        ' Looked up through the group so the instance added to the ribbon gets its own images,
        ' separate from the shared ones.
        Me.SetToolImage(editGroup.Tools("NewItem"), "CalendarAdd")
        Me.SetToolImage(editGroup.Tools("Copy"), "Copy")
        Me.SetToolImage(editGroup.Tools("Paste"), "Paste")
        Me.SetToolImage(editGroup.Tools("Delete"), "Delete")

        ' The resource must be an Icon. A missing key yields Nothing, and ToBitmap then
        ' throws.
        ToolBarsManager.Tools("Events").SharedProps.AppearancesSmall.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("_EventSmall"), System.Drawing.Icon).ToBitmap

        ' Shared props apply to every instance of the tool, including the one added to the View
        ' group below.
        ToolBarsManager.Tools("CurrentView").SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("View"), System.Drawing.Icon).ToBitmap

        ToolBarsManager.Tools("ChangeType").SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("ChangeType"), System.Drawing.Icon).ToBitmap
        ToolBarsManager.Tools("CurrentItem").SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("CurrentItem"), System.Drawing.Icon).ToBitmap
        ToolBarsManager.Tools("ClearAllData").SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("AllItems"), System.Drawing.Icon).ToBitmap

        ' The View group holds the message history and the current view tools, both in large size.
        Dim viewGroup As New RibbonGroup("View")
        viewGroup.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ToolBarsManager.Tools("MessageHistory"),
                                 ToolBarsManager.Tools("CurrentView")})
        viewGroup.PreferredToolSize = RibbonToolSize.Large

        ribbonTab.Groups.AddRange(New RibbonGroup() {editGroup, viewGroup})

        ' Together with the default file menu style, this leaves the application menu button
        ' without a custom image.
        Me.ToolBarsManager.Ribbon.ApplicationMenuButtonImage = Nothing
        Me.ToolBarsManager.Ribbon.FileMenuStyle = Infragistics.Win.UltraWinToolbars.FileMenuStyle.Default
        ' Clearing first makes this tab the only non-inherited ribbon tab.
        Me.ToolBarsManager.Ribbon.NonInheritedRibbonTabs.Clear()
        Me.ToolBarsManager.Ribbon.NonInheritedRibbonTabs.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonTab() {ribbonTab})
        ' Only the ribbon is shown; the quick access toolbar stays hidden.
        Me.ToolBarsManager.Ribbon.QuickAccessToolbar.Visible = False
        Me.ToolBarsManager.Ribbon.Visible = True

        ' A shared large image, which shows because the left tool area is set to use large images
        ' below.
        ToolBarsManager.Tools("Clear").SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("Clear"), System.Drawing.Icon).ToBitmap


        ' These four tools form the left column of the application menu.
        Dim leftTools() As Infragistics.Win.UltraWinToolbars.ToolBase =
        New Infragistics.Win.UltraWinToolbars.ToolBase() {ToolBarsManager.Tools("Save"),
                                                          ToolBarsManager.Tools("Import"),
                                                          ToolBarsManager.Tools("CopyFromTo"),
                                                          ToolBarsManager.Tools("Clear")}

        DirectCast(Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaLeft, Infragistics.Win.UltraWinToolbars.ApplicationMenuToolAreaLeft).NonInheritedTools.AddRange(leftTools)
        ' MinWidth keeps the left column at least 25 wide; tooltips are turned off and large
        ' images turned on just after.
        DirectCast(Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaLeft, Infragistics.Win.UltraWinToolbars.ApplicationMenuToolAreaLeft).MinWidth = 25
        Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaLeft.Settings.ShowToolTips = Infragistics.Win.DefaultableBoolean.False
        Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaLeft.Settings.UseLargeImages = Infragistics.Win.DefaultableBoolean.True
        'For the tool area to the right of the ApplicationMenu
        CType(Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaRight, Infragistics.Win.UltraWinToolbars.ApplicationMenuToolAreaRight).Settings.ToolAppearance.TextTrimming = TextTrimming.EllipsisWord

        Dim exitTool() As Infragistics.Win.UltraWinToolbars.ToolBase =
                    New Infragistics.Win.UltraWinToolbars.ToolBase() {
                        ToolBarsManager.Tools("Exit")}
        ' NonInheritedTools.AddRange appends, so Exit lands after any tools already in the footer.
        Me.ToolBarsManager.Ribbon.ApplicationMenu.FooterToolbar.NonInheritedTools.AddRange(exitTool)

        ' Index 0 is the Exit tool only when the footer held no tools before the AddRange.
        Me.ToolBarsManager.Ribbon.ApplicationMenu.FooterToolbar.Tools(0).SharedProps.AppearancesSmall.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject("Close"), System.Drawing.Icon).ToBitmap
        ' ImageAndText shows both the Close icon and the tool's caption in the footer.
        Me.ToolBarsManager.Ribbon.ApplicationMenu.FooterToolbar.Tools(0).SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText

        ' Together with EllipsisWord trimming, long entries in the right area are cut at a word
        ' with an ellipsis once they pass 210.
        CType(Me.ToolBarsManager.Ribbon.ApplicationMenu.ToolAreaRight, Infragistics.Win.UltraWinToolbars.ApplicationMenuToolAreaRight).MaxWidth = 210

        ' Help, content and about tools go on the tab item toolbar, which sits on the ribbon's tab
        ' row.
        Me.ToolBarsManager.Ribbon.TabItemToolbar.NonInheritedTools.AddRange(
                                    New Infragistics.Win.UltraWinToolbars.ToolBase() {ToolBarsManager.Tools("HelpItem"),
                                                                                      ToolBarsManager.Tools("ContentItem"),
                                                                                      ToolBarsManager.Tools("About")})
        ' Reset so the next Execute captures the manager again, since the field is only filled
        ' while it is Nothing.
        Me.ToolBarsManager = Nothing
    End Sub

    ''' <summary>
    ''' Instance small and large images come from imageKey, and the shared large image from
    ''' imageKey &amp; "Small". For example, "Copy" uses "Copy" and "CopySmall". Both must be
    ''' Icon resources.
    ''' </summary>
    Private Sub SetToolImage(tool As ToolBase,
                             imageKey As String)
        ' A missing key or a resource that is not an Icon throws here, before any image on the
        ' tool has changed.
        tool.InstanceProps.AppearancesSmall.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject(imageKey), System.Drawing.Icon).ToBitmap
        ' Points the large instance image at the same bitmap object as the small one, so no second
        ' bitmap is made.
        tool.InstanceProps.AppearancesLarge.Appearance.Image = tool.InstanceProps.AppearancesSmall.Appearance.Image
        tool.SharedProps.AppearancesLarge.Appearance.Image = DirectCast(My.Resources.SchedulerResource.ResourceManager.GetObject(imageKey & "Small"), System.Drawing.Icon).ToBitmap
    End Sub
#End Region

End Class
