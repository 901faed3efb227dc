Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Plugin

''' <summary>
''' PID loops on the stand-ins' ShortStack controller (Controller2): two loops placed on the sheet take loops 1 and 2 and
''' build; the "Pid Values" viewer's View Trend Log... opens a loop's monitoring window, whose Pid Loop Configuration Apply
''' writes the loop's parameters (its UCPTpidParameters, of the controller's UNVT_pid_parameters type) to the device, where
''' they are read back, and whose first window holds the loop's input, setpoint and output.
''' </summary>
Public Class ShortStackPidLoopTests

    <Fact>
    Public Sub TwoPidLoopsLandAndBuildAndTheirParametersAreWrittenToTheDeviceAndReadBack()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim loops = PlaceTwoLoops(app)
                Dim built = app.CompileProject(False, False, True)
                Application.DoEvents()
                Assert.True(built, If(built, "", String.Join(Environment.NewLine, app.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message))))

                Dim viewer = PidValues(app)
                Dim row = SelectRow(viewer, loops(1))
                Dim window = OpenMonitor(viewer)
                Try
                    ' The window's Pid Loop Configuration, bound to the loop, then its Apply.
                    loops(1).ProportionalBand.Value = 6.5
                    loops(1).IntegralTime.Value = 120
                    loops(1).ReverseAction.Value = True
                    CType(window.Controls.Find("Button1", True).Single(), Button).PerformClick()
                    WaitForTasks(app)
                Finally
                    window.Close()
                End Try
                Assert.Empty(dialogs)

                ' Read back from the device over what the project holds.
                loops(1).ProportionalBand.Value = 1
                loops(1).IntegralTime.Value = 1
                loops(1).ReverseAction.Value = False
                loops(1).ReadConfigurationFromDevice(app.DevicePlatform)
                Assert.Equal(6.5, CDbl(loops(1).ProportionalBand.Value))
                Assert.Equal(120.0, CDbl(loops(1).IntegralTime.Value))
                Assert.True(CBool(loops(1).ReverseAction.Value))
                Assert.Equal("6.5", row.Cells.Cast(Of DataGridViewCell)().Single(Function(c) c.OwningColumn.HeaderText = "Proportional Band").FormattedValue)
            End Sub)
    End Sub

    <Fact>
    Public Sub APidLoopsParametersWrittenToTheDeviceComeBackBySynchronizeUploadFromDevice()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim pid = PlaceTwoLoops(app)(1)
                pid.ProportionalBand.Value = 6.5
                pid.IntegralTime.Value = 120
                pid.ReverseAction.Value = True
                pid.ConfigureDevice(app.DevicePlatform) ' as the monitoring window's Apply writes them
                pid.ProportionalBand.Value = 9
                pid.IntegralTime.Value = 60
                pid.ReverseAction.Value = False

                ' Synchronize, Upload from device, as the wizard runs it.
                Dim manager = New Braretix.Gpl.Model.Synchronization.DefaultSynchronizationManagerCreator().CreateSynchronizationManager(app.DevicePlatform)
                manager.SetResourceManager(app.ProjectManager.Project.ResourceManager)
                manager.Direction = Braretix.Gpl.Model.Configuration.SynchronizationDirection.UploadFromDevice
                manager.InitializeTasks()
                manager.Run()
                Dim failed = manager.Tasks.Where(Function(t) t.HasBeenRun AndAlso Not t.RunResult.Success).Select(Function(t) t.TaskName & ": " & t.RunResult.Exception.ToString()).ToList()
                Assert.True(failed.Count = 0, String.Join(Environment.NewLine, failed))

                Assert.Equal(6.5, CDbl(pid.ProportionalBand.Value))
                Assert.Equal(120.0, CDbl(pid.IntegralTime.Value))
                Assert.True(CBool(pid.ReverseAction.Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub APidLoopsMonitoringWindowReopenedWithAutoRangeSavedOffShowsTheLoopsValuesInItsFirstWindow()
        WithTwoLoopsOverLns(
            Sub(app, loops)
                Dim viewer = PidValues(app)
                SelectRow(viewer, loops(0))
                Dim first = OpenMonitor(viewer)
                first.TrendLogManager.AutoRange = False ' Auto Range unchecked, kept when the window closes
                first.Close()
                Application.DoEvents()
                Dim window = OpenMonitor(viewer)
                Try
                    Assert.False(window.TrendLogManager.AutoRange)
                    Dim series = window.TrendLogManager.Series
                    Dim waited = Stopwatch.StartNew()
                    While series.ItemByName("Output").Count = 0 AndAlso waited.ElapsedMilliseconds < 10000
                        Application.DoEvents() ' the window reads the loop's data once a second
                    End While
                    Assert.Equal(20.5F, series.ItemByName("Input")(0).Y)
                    Assert.Equal(21.0F, series.ItemByName("Setpoint")(0).Y)
                    Assert.Equal(35.0F, series.ItemByName("Output")(0).Y)
                    ' Each value is drawn within the chart's plot area, on its series' axis.
                    Dim bounds = window.TrendLogManager.TargetBounds
                    For Each name In {"Input", "Setpoint", "Output"}
                        Dim axis = window.TrendLogManager.VerticalAxis.ItemByName(If(name = "Output", "%", "Value"))
                        Assert.InRange(axis.MappingInfo.SourceToTarget(series.ItemByName(name)(0).Y), bounds.Top, bounds.Bottom)
                    Next
                Finally
                    window.Close()
                End Try
            End Sub)
    End Sub

    ''' <summary>GFX on Controller2 over the LNS stand-in with PlaceTwoLoops' blocks placed: the action is given the loops they take.</summary>
    Friend Shared Sub WithTwoLoopsOverLns(action As Action(Of GplApplication, List(Of ShortStackPidResource)))
        GfxLonBuildTests.WithGfxOn("Controller2", Nothing, Sub(app, main, dialogs) action(app, PlaceTwoLoops(app)))
    End Sub

    ''' <summary>Two Pid Loop blocks placed on the first sheet, each controlling a network variable output from two network variable inputs (input and setpoint), with the loops they take.</summary>
    Private Shared Function PlaceTwoLoops(app As GplApplication) As List(Of ShortStackPidResource)
        Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
        Dim blocks = {New ShortStackPidLoop(), New ShortStackPidLoop()}
        For Each block In blocks
            Dim input As New ShortStackNetworkVariableInput(), setpoint As New ShortStackNetworkVariableInput(), output As New ShortStackNetworkVariableOutput()
            For Each shape As Braretix.Gpl.Model.Shapes.Blocks.Block In {input, setpoint, block, output}
                sheet.Shapes.Add(shape)
            Next
            Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(input.OutputPorts(0), block.InputPorts("Input"))
            Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(setpoint.OutputPorts(0), block.InputPorts("Setpoint"))
            Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(block.OutputPorts("Output"), output.InputPorts(0))
        Next
        Application.DoEvents()
        Dim loops = blocks.Select(Function(b) CType(b.IndexProperty.Resource, ShortStackPidResource)).ToList()
        Assert.Equal({0, 1}, loops.Select(Function(l) l.Index))
        Return loops
    End Function

    Private Shared Function PidValues(app As GplApplication) As UIPlatforms.ResourceViewers.ResourceViewGrid
        Return app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.ResourceViewGrid)().Single(Function(v) v.ViewerName = "Pid Values")
    End Function

    Private Shared Function SelectRow(viewer As UIPlatforms.ResourceViewers.ResourceViewGrid, pid As ShortStackPidResource) As DataGridViewRow
        Dim row = viewer.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CType(r.Tag, UIPlatforms.ResourceViewers.ResourceWrapper).Resource Is pid)
        viewer.ClearSelection()
        row.Selected = True
        Return row
    End Function

    ''' <summary>The selected row's View Trend Log...: the loop's monitoring window.</summary>
    Private Shared Function OpenMonitor(viewer As UIPlatforms.ResourceViewers.ResourceViewGrid) As UIPlatforms.PidMonitoringForm
        viewer.GetType().GetMethod("OnContextMenuToolClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(viewer, {viewer.GetContextMenuItem("PidMonitor")})
        Return Application.OpenForms.OfType(Of UIPlatforms.PidMonitoringForm)().Single()
    End Function

    Private Shared Sub WaitForTasks(app As GplApplication)
        Dim tasks = app.ProjectManager.Project.TaskManager
        Dim waited = Stopwatch.StartNew()
        While tasks.IsProcessingTasks AndAlso waited.ElapsedMilliseconds < 20000
            Application.DoEvents()
        End While
    End Sub

    Friend Shared Function LonWorksAX(port As Integer) As Func(Of IDirectConnectionHandler)
        Return Function()
                   Dim handler As New LonAXConnectionHandler()
                   CType(handler, IDirectConnectionHandler).Initialize()
                   For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                       handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                   Next
                   Return handler
               End Function
    End Function

End Class
