' Shows a live trend chart of a PID loop's input, setpoint and output, next to a docked
' configuration panel for the loop's resource. After the base form's setup hooks build the three
' series and the dock pane, a one-second timer polls the control helper on a worker thread and
' adds a timestamped point to each series. A lock shared by polling and disposal stops the form
' from being torn down while points are being added. Setpoint overrides made from the menu are
' remembered, so disposal can hand the setpoint back to automatic.
Imports System.Timers
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports Braretix.Win.Graphics.TrendLog
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms
    Public Class PidMonitoringForm

#Region "Variable Declaration"
        ''' <summary>
        ''' Starts disabled. PostInitialization attaches the handler and starts it, and each tick
        ''' switches it off while reading, so slow reads never overlap.
        ''' </summary>
        Private m_SynchronizedTimer As New System.Timers.Timer() With {.Interval = 1000, .Enabled = False}
        Private m_PidResource As AdvancedConfigurableResource
        ''' <summary>
        ''' Raised once a setpoint override is confirmed, so DisposeObjects knows to call
        ''' ReturnSetpointToAuto.
        ''' </summary>
        Private m_SetpointFlagRaised As Boolean = False
        ''' <summary>
        ''' Shared by ReadData and DisposeObjects, so the timer, dock manager and chart are never
        ''' released halfway through adding a sample.
        ''' </summary>
        Private m_CloseRequestLockObject As New Object
#End Region

#Region "Properties"
        Protected ReadOnly Property SynchronizedTimer As System.Timers.Timer
            Get
                Return m_SynchronizedTimer
            End Get
        End Property

        Public Property PidResource As AdvancedConfigurableResource
            Get
                Return m_PidResource
            End Get
            Set(value As AdvancedConfigurableResource)
                m_PidResource = value
            End Set
        End Property

        ''' <summary>
        ''' Supplies the samples, the configuration control and the setpoint override. It must be
        ''' set before PostInitialization, which uses its Control and starts the timer.
        ''' </summary>
        Public Property PidLoopControlHelper As IPidControlHelper
#End Region

#Region "Life span"
        ' Create the data variables
        Protected Overrides Sub CreateSeries()
            ' Colors, series names and time-axis names are matched by index. Input and Setpoint
            ' share the "HInput" time axis, while Output uses "HOutput".
            Dim colors As Color() = {Color.LimeGreen, Color.Orange, Color.DeepSkyBlue}
            ' Create the Y output variable
            Dim seriesNames As String() = {"Input", "Setpoint", "Output"}
            Dim horizontalAxisName As String() = {"HInput", "HInput", "HOutput"}

            TrendLogManager.AutoRange = True
            TrendLogManager.DrawSeriesPoint = False
            TrendLogManager.MultipleVerticalAxisPaint = True

            ' declare the 2 X axys
            TrendLogManager.HorizontalAxis.Add(New DateTimeHorizontalAxisInfo(TrendLogManager, horizontalAxisName(0), System.Drawing.Color.Green, Font, DateTime, DateTime.AddMinutes(4)) With {.BaseDisplayName = "Time", .GroupName = "H"})
            ' Both time axes cover the four minutes after DateTime. The second one is drawn in
            ' Output's color.
            TrendLogManager.HorizontalAxis.Add(New DateTimeHorizontalAxisInfo(TrendLogManager, horizontalAxisName(2), colors(2), Font, DateTime, DateTime.AddMinutes(4)) With {.BaseDisplayName = "Time", .GroupName = "H"})
            ' declare the Y axys
            TrendLogManager.VerticalAxis.Add(New NumericVerticalAxisInfo(TrendLogManager, "Value", System.Drawing.Color.Green, Font, -100, 200) With {.GroupName = ""})
            ' Output is plotted against this "%" axis, which runs from -1 to 102. Input and
            ' Setpoint use "Value", which runs from -100 to 200.
            TrendLogManager.VerticalAxis.Add(New NumericVerticalAxisInfo(TrendLogManager, "%", colors(2), Font, -1, 102) With {.GroupName = ""})
            TrendLogManager.MaximumCount = 10000
            TrendLogManager.MultipleVerticalAxisPaint = False

            For i As Integer = 0 To seriesNames.Length - 1
                ' For example, i = 2 gives "Output", so that series goes on the "%" axis and the
                ' "HOutput" time axis in DeepSkyBlue. i = 1 gives "Setpoint" on "Value" and
                ' "HInput" in Orange. The names must match those used in the lookups in ReadData
                ' and ChangeSetpoint.
                Dim axisName As String = IIf(seriesNames(i).Equals("Output"), "%", "Value")
                TrendLogManager.Series.Add(New DateTimeSeries(TrendLogManager, TrendLogManager.VerticalAxis.ItemByName(axisName), TrendLogManager.HorizontalAxis.ItemByName(horizontalAxisName(i)), SeriesLineStyle.ContinousLine, seriesNames(i), colors(i)) With {.Thickness = 3, .LineStyle = SeriesLineStyle.DotLine})
            Next

            Loaded = True
        End Sub

        Protected Overrides Sub DisposeObjects()
            ' The handler is removed and the timer stopped before anything else is released. If
            ' ReturnSetpointToAuto fails, the failure is ignored and the rest is still released.
            ' Any other failure silently ends the teardown.
            Try
                SyncLock m_CloseRequestLockObject
                    RemoveHandler m_SynchronizedTimer.Elapsed, AddressOf TimersTimerElapsedHandler
                    SynchronizedTimer.Stop()
                    SynchronizedTimer.Dispose()
                    ' The setpoint is handed back to automatic control only if the user overrode
                    ' it.
                    If m_SetpointFlagRaised Then
                        Try
                            PidLoopControlHelper.ReturnSetpointToAuto()
                        Catch ex As Exception
                        End Try
                    End If
                    ' The Apply button exists only if GetControlHolder has run, which happens
                    ' through LoadConfigurator.
                    If Not m_ConfigurationApply Is Nothing Then
                        m_ConfigurationApply.Dispose()
                        m_ConfigurationApply = Nothing
                    End If
                    UltraDockManager1.Enabled = False
                    UltraDockManager1.Dispose()
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub

        Protected Overrides Sub PreInitialization()
            TrendLogManager.GroupName = "Pid"
            TrendLogManager.SeriesAxisColorSynchronized = True
            Icon = TrendLogManager.GetIcon(ActionIcon.PidLogo)
            ' GetDisplayName reads m_PidResource, so PidResource must already be assigned when
            ' this runs. A resource used by a block gives "Pid Loop [ <that block's NamePath> ]".
            Text = String.Format("Pid Loop [ {0} ]", GetDisplayName())
            UltraStatusBar1.Panels("Message").Text = ""
        End Sub

        Protected Overrides Sub PostInitialization()
            ' LoadConfigurator runs first because it builds the dock pane and the Apply button
            ' from PidLoopControlHelper.Control. The handler is attached before Start so that no
            ' tick goes unhandled.
            LoadConfigurator()
            ObjectToBind = m_PidResource
            UltraStatusBar1.Panels("Device").Text = Application.DevicePlatform.Device.Name
            AddHandler m_SynchronizedTimer.Elapsed, AddressOf TimersTimerElapsedHandler
            SynchronizedTimer.Start()
        End Sub

        Protected Overrides Sub CustomizexMenuItems(ByVal menu As PopupMenuTool)
            ' The keys "Configure" and "Setpoint" are the ones ToolbarsManager_ToolClick handles
            ' here, and the ones CreateToolbarSettingMenu adds by key.
            MenuGenerator.AddButtonTool(menu, "Configure", "Configure...", Shortcut.None, False)
            MenuGenerator.AddButtonTool(menu, "Setpoint", "Change Setpoint...", Shortcut.None, False)
        End Sub

        Protected Overrides Sub CreateToolbarSettingMenu()
            Dim settingMenu As PopupMenuTool = MenuGenerator.CreateToolBarMenu(Nothing, "Setting", "Setting", TrendLogManager.GetImage(ActionIcon.Setting), False)
            settingMenu.InstanceProps.IsFirstInGroup = True
            ' The window's own tools the menu names below, made first as the base form makes its tools.
            MenuGenerator.AddStateButtonTool(Nothing, BackgroundOperation.AutoSizeTime, "Auto Size Time", Shortcut.None, False)
            MenuGenerator.AddStateButtonTool(Nothing, BackgroundOperation.AutoScrollX, "Auto Scroll X", Shortcut.None, False)
            MenuGenerator.AddStateButtonTool(Nothing, BackgroundOperation.ShowMaximumValue, "Show Maximum Value", Shortcut.None, False)
            MenuGenerator.AddStateButtonTool(Nothing, BackgroundOperation.ShowMinimumValue, "Show Minimum Value", Shortcut.None, False)
            ' Tools are added to the menu by key, so a tool must already exist under each key.
            settingMenu.Tools.AddTool("Configure")
            settingMenu.Tools.AddTool("Setpoint")
            ' IsFirstInGroup starts new groups at Auto Size Time and at Show Minimum Value. This
            ' gives three groups: the two dialog items; time, scroll and maximum; and minimum on
            ' its own.
            settingMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.AutoSizeTime)).InstanceProps.IsFirstInGroup = True
            settingMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.AutoScrollX))
            settingMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowMaximumValue))
            settingMenu.Tools.AddTool(MenuGenerator.GetKeyValue(BackgroundOperation.ShowMinimumValue)).InstanceProps.IsFirstInGroup = True

            AddToolToRibon("Tools", "Settings", settingMenu.Key)
        End Sub
#End Region

#Region "Event handlers"
        Private Sub TimersTimerElapsedHandler(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            ' Elapsed runs on a thread-pool thread. Disabling the timer first keeps a slow read
            ' from overlapping the next tick, and Finally re-arms it even when ReadData fails.
            m_SynchronizedTimer.Enabled = False
            Try
                'Synchronized read
                ReadData()
            Finally
                m_SynchronizedTimer.Enabled = True
            End Try
        End Sub

        Private Sub ReadData()
            Try
                ' The helper is read outside the lock so that a slow read does not hold up
                ' disposal. The sample is dropped if, by then, the form is disposed, the chart is
                ' gone or the device is offline.
                Dim pidData As PidData = PidLoopControlHelper.ReadData()
                SyncLock m_CloseRequestLockObject
                    If m_Disposed = True OrElse TrendLogManager Is Nothing OrElse Not Application.DevicePlatform.DeviceIsOnline() Then Return
                    'call synchronized
                    Dim output As DateTimeSeries = TrendLogManager.Series.ItemByName("Output")
                    Dim input As DateTimeSeries = TrendLogManager.Series.ItemByName("Input")
                    Dim setpoint As DateTimeSeries = TrendLogManager.Series.ItemByName("Setpoint")
                    ' One timestamp is shared by all three points, so each tick lines up across
                    ' the series.
                    Dim d As DateTime = DateTime.Now()
                    input.Add(New DateTimeLogPoint(d, pidData.Input))
                    setpoint.Add(New DateTimeLogPoint(d, pidData.Setpoint))
                    output.Add(New DateTimeLogPoint(d, pidData.Output))
                End SyncLock
            Catch ex As Exception
                ' Any failure, including a failed read, is logged and that tick's sample is lost.
                ' The timer keeps running.
                ErrorManager.LogError(ex)
            End Try
        End Sub

        Private Sub ConfigurationApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ConfigurationApply.Click
            ' HasChanged is captured before Save and m_PidResource.Save run, so the project
            ' notification reflects whether there were edits before saving.
            Dim changed As Boolean = m_PidResource.HasChanged
            'save all
            Save()
            m_PidResource.Save()
            If changed Then
                m_PidResource.Project.NotifyProjectChanged()
            End If
            ' The device is reconfigured on every Apply, whether or not anything changed.
            m_PidResource.ConfigureDeviceAsync(Application.DevicePlatform)
        End Sub

        Private Sub ChangeSetpoint()
            Dim setpoint As Series = TrendLogManager.Series.ItemByName("Setpoint")
            Dim value As Single
            ' The dialog is prefilled with the newest plotted setpoint, for example 42.5 if that
            ' was the last Y. It starts at 0 when nothing has been plotted yet.
            If setpoint.Count > 0 Then
                value = setpoint(setpoint.Count - 1).Y
            End If
            If InputDialog.GetData("Select Setpoint", "Setpoint", value, value) Then
                Try
                    PidLoopControlHelper.OverrideSetpoint(value)
                Catch ex As Exception
                    ErrorManager.LogError(ex, String.Format("An error occured while setting the pid setpoint value {0}.", value.ToString))
                End Try
                ' The flag is raised even when the override threw, so closing still tries to
                ' return the setpoint to automatic.
                m_SetpointFlagRaised = True
            End If
        End Sub

        Protected Overrides Sub ToolbarsManager_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            ' While Manual is true, no tool is handled here. Otherwise the two local keys return
            ' early and every other key goes to MenuGenerator.
            If Not Manual Then
                Select Case e.Tool.Key
                    Case "Configure"
                        ConfigurePidResource()
                        Return
                    Case "Setpoint"
                        ChangeSetpoint()
                        Return
                    Case Else
                        MenuGenerator.ToolClick(e)
                End Select
            End If
        End Sub

        Protected Sub ConfigurePidResource()
            ' The configuration pane starts unpinned, so pinning all panes brings it into view,
            ' docked.
            UltraDockManager1.PinAll()
        End Sub

        Private Sub LoadConfigurator()
            Dim DockAreaPane3 As New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("23763b00-0592-41cf-85d1-87982ddf5dd9"))
            ' The fourth argument repeats the dock area's GUID, which ties the pane to that area.
            ' Both values must stay equal if either is changed.
            Dim DockableControlPane1 As New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("b6b4a88f-0035-4b81-add8-c71cf91226fd"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("23763b00-0592-41cf-85d1-87982ddf5dd9"), -1)

            UltraDockManager1.CompressUnpinnedTabs = False
            DockAreaPane3.ChildPaneStyle = ChildPaneStyle.HorizontalSplit
            ' Wraps the helper's control with an Apply button. This call also sets
            ' m_ConfigurationApply.
            DockableControlPane1.Control = GetControlHolder(PidLoopControlHelper.Control)
            DockableControlPane1.FlyoutSize = New System.Drawing.Size(430, -1)
            DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(288, 143, 424, 329)
            ' The pane cannot be closed, floated or dragged. It can only be pinned, resized, or
            ' docked to the right or bottom.
            DockableControlPane1.Pinned = False
            DockableControlPane1.Settings.AllowClose = Infragistics.Win.DefaultableBoolean.[False]
            DockableControlPane1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[True]
            DockableControlPane1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
            DockableControlPane1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[True]
            DockableControlPane1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.[False]
            DockableControlPane1.Settings.AllowDragging = Infragistics.Win.DefaultableBoolean.[False]
            DockableControlPane1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
            DockableControlPane1.Settings.AllowPin = Infragistics.Win.DefaultableBoolean.[True]
            DockableControlPane1.Settings.AllowResize = Infragistics.Win.DefaultableBoolean.[True]
            DockableControlPane1.Size = New System.Drawing.Size(100, 100)
            DockableControlPane1.Text = "Pid Loop Configuration"

            DockAreaPane3.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
            DockAreaPane3.Size = New System.Drawing.Size(430, 415)

            ' Existing dock areas are cleared, so this is the only area the manager holds.
            UltraDockManager1.DockAreas.Clear()
            UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane3})
            UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindow
            UltraDockManager1.HostControl = Me
            UltraDockManager1.ShowMaximizeButton = True
            UltraDockManager1.WindowStyle = CType(6, Infragistics.Win.UltraWinDock.WindowStyle)
            UltraDockManager1.UnpinnedTabAreaAppearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(255, Byte), Integer))
            If Not DesignMode Then
                ' Outside the designer, values stored for this form type replace the window style
                ' and colors. Each lookup falls back to the current value.
                UltraDockManager1.WindowStyle = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "WindowStyle", UltraDockManager1.WindowStyle)

                Dim app As Infragistics.Win.Appearance = UltraDockManager1.UnpinnedTabAreaAppearance
                Dim back As Color = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "BackColor", app.BackColor)
                Dim fore As Color = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "ForeColor", app.ForeColor)
                Dim gradientStyle As Infragistics.Win.GradientStyle = CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "GradientStyle", app.BackGradientStyle)
                ' Restyling happens only when the stored back color differs from the current one.
                ' A changed fore color or gradient on its own is not applied.
                If back <> app.BackColor Then
                    ChangeApparence(app, back, fore, gradientStyle)
                    SetPaneSettings(DockAreaPane3.DefaultPaneSettings, back, fore, gradientStyle)
                    SetPaneSettings(DockableControlPane1.Settings, back, fore, gradientStyle)
                End If
            End If
        End Sub

        Private Sub ChangeApparence(ByVal app As Infragistics.Win.AppearanceBase, ByVal back As Color, ByVal fore As Color, ByVal gradientStyle As Infragistics.Win.GradientStyle)
            app.BackColor = back
            app.ForeColor = fore
            app.BackGradientStyle = gradientStyle
        End Sub

        Private Sub SetPaneSettings(ByVal settings As PaneSettings, ByVal back As Color, ByVal fore As Color, ByVal gradientStyle As Infragistics.Win.GradientStyle)
            ' Appearances guarded by a Has property are restyled only when that property reports
            ' one is present. All the others are always set.
            ChangeApparence(settings.ActiveCaptionAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.HotTrackingCaptionAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.ActivePaneAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.Appearance, back, fore, gradientStyle)
            ChangeApparence(settings.PaneAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.TabAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.ActiveTabAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.SelectedTabAppearance, back, fore, gradientStyle)
            If settings.HasActiveSlidingGroupAppearance Then ChangeApparence(settings.ActiveSlidingGroupAppearance, back, fore, gradientStyle)
            If settings.HasCaptionAppearance Then ChangeApparence(settings.CaptionAppearance, back, fore, gradientStyle)
            If settings.HasHorizontalCaptionGrabHandleAppearance Then ChangeApparence(settings.HorizontalCaptionGrabHandleAppearance, back, fore, gradientStyle)
            If settings.HasHotTrackingSlidingGroupAppearance Then ChangeApparence(settings.HotTrackingSlidingGroupAppearance, back, fore, gradientStyle)
            If settings.HasHotTrackingTabAppearance Then ChangeApparence(settings.HotTrackingTabAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.SelectedSlidingGroupAppearance, back, fore, gradientStyle)
            ChangeApparence(settings.SlidingGroupAppearance, back, fore, gradientStyle)
            If settings.HasVerticalCaptionGrabHandleAppearance Then ChangeApparence(settings.VerticalCaptionGrabHandleAppearance, back, fore, gradientStyle)
        End Sub

        Private Function GetControlHolder(ByVal ctrl As Control) As System.Windows.Forms.Panel
            Dim panel1 As New System.Windows.Forms.Panel()
            Dim panel2 As New System.Windows.Forms.Panel()
            Dim panel3 As New System.Windows.Forms.Panel()
            Dim Button1 As New System.Windows.Forms.Button()
            ' panel3 is added before panel2, so panel2 is docked first and takes the top strip,
            ' leaving panel3 to fill the rest.
            panel1.Controls.Add(panel3)
            panel1.Controls.Add(panel2)
            panel1.Location = New System.Drawing.Point(12, 12)
            panel1.Name = "Panel1"
            panel1.Size = New System.Drawing.Size(424, 329)
            panel1.Padding = New System.Windows.Forms.Padding(5, 1, 1, 1)

            panel3.Controls.Add(ctrl)
            ' AutoScroll lets the hosted control keep its own size and be scrolled when the pane
            ' is smaller.
            panel3.AutoScroll = True
            panel3.Dock = System.Windows.Forms.DockStyle.Fill
            panel3.Location = New System.Drawing.Point(0, 0)
            panel3.Name = "Panel3"
            panel3.Size = New System.Drawing.Size(424, 299)

            panel2.Controls.Add(Button1)
            panel2.Dock = System.Windows.Forms.DockStyle.Top
            panel2.Location = New System.Drawing.Point(0, 299)
            panel2.Name = "Panel2"
            panel2.Size = New System.Drawing.Size(424, 30)

            Button1.Location = New System.Drawing.Point(346, 4)
            Button1.Name = "Button1"
            Button1.Size = New System.Drawing.Size(75, 23)
            Button1.TabIndex = 0
            Button1.Text = "&Apply"
            Button1.UseVisualStyleBackColor = True
            ' Keeping the button in m_ConfigurationApply hooks it to ConfigurationApply_Click and
            ' lets DisposeObjects dispose it.
            m_ConfigurationApply = Button1

            Return panel1
        End Function
#End Region

#Region "Methods"
        Private Function GetDisplayName() As String
            ' A resource with users is named after its first user's NamePath, and that user must
            ' be a Block or the cast throws. A resource without users uses its own Name.
            If m_PidResource.ResourceUsers.Count > 0 Then
                Return CType(m_PidResource.ResourceUsers(0).User, Braretix.Gpl.Model.Shapes.Blocks.Block).NamePath
            End If
            Return m_PidResource.Name
        End Function
#End Region

    End Class
End Namespace
