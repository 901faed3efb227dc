Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data.Lon

''' <summary>
''' Configuration properties of the stand-ins' ShortStack controller (Controller2): the constants' values, on the Program
''' object's UCPT_constant_numf_1to7, _enum_1to31, _bool_1to248 (the controller's device set) and SCPTsetPnts, go to the
''' device and come back by Synchronize; configuration property values land on the device and come back in its order.
''' </summary>
Public Class ShortStackConstantsTests

    <Fact>
    Public Sub ConstantsAreSynchronizedWithTheDeviceAndADeletedOneLeavesNoResourceInUse()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                Dim blocks As New List(Of ShortStackConstantObject) From {New ShortStackNumericConstant(), New ShortStackNumericConstant(), New ShortStackBooleanConstant(), New ShortStackEnumConstant()}
                Dim setpointBlock As New ShortStackSetpointConstant()
                For Each block In blocks
                    sheet.Shapes.Add(block)
                Next
                sheet.Shapes.Add(setpointBlock)
                Application.DoEvents()
                ConfigureAndOK(app) ' the resource tree, which holds the controller's hardware inputs and outputs too
                Dim constants = blocks.Select(Function(b) CType(b.IndexProperty.Resource, ShortStackObjectConstantResource)).ToList()
                Dim setpoint = CType(setpointBlock.IndexProperty.Resource, ShortStackSetpointConstantResource)
                Dim values = {21.5, -3.25, 1, 4}
                For i = 0 To 3
                    constants(i).InitialValue.Value = values(i)
                Next
                setpoint.OccupiedCool.Value = 24.5
                Assert.Empty(Synchronize(app, SynchronizationDirection.DownloadToDevice))
                Assert.Equal(values, constants.Select(Function(c) c.ReadValue(True)))

                ' The enum constant deleted, the others' values changed in the project: Upload brings the device's back.
                sheet.Shapes.Remove(blocks(3))
                Application.DoEvents()
                Assert.Empty(app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackEnumConstantResource)())
                For Each constant In constants
                    constant.InitialValue.Value = 0
                Next
                setpoint.OccupiedCool.Value = 20
                Assert.Empty(Synchronize(app, SynchronizationDirection.UploadFromDevice))
                Assert.Equal(values.Take(3), constants.Take(3).Select(Function(c) CDbl(c.InitialValue.Value)))
                Assert.Equal(24.5, CDbl(setpoint.OccupiedCool.Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub ConfigurationPropertiesLandOnTheDeviceAndComeBackInItsOrder()
        ShortStackPidLoopTests.WithTwoLoopsOverLns(
            Sub(app, loops)
                Dim nvo = app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackNetworkVariableOutputResource)().Single(Function(r) r.Index = 0)
                Dim pid = loops(0)
                pid.ProportionalBand.Value = 6
                pid.IntegralTime.Value = 240
                pid.ConfigureDevice(app.DevicePlatform) ' as the monitoring window's Apply writes them
                ' The device holds them field by field in UNVT_pid_parameters' layout: PB 6.0, then IT 240.0.
                Dim cp = CType(app.DevicePlatform.Device.GetService(Of ILonService)().GetObjectFromQuery("LonMarkObjects:ProgrammaticName=Program/ConfigurationProperties:ProgrammaticName=UCPTpidParameters01", False), IConfigurationProperty)
                cp.Refresh(True)
                Assert.Equal(New Byte() {&H40, &HC0, 0, 0, &H43, &H70, 0, 0}, CType(cp, ILonDataObject).RawValue.Take(8))

                nvo.CovPeriod.Value = 1
                nvo.CovMinSendTime.Value = 1
                pid.ProportionalBand.Value = 1
                Assert.Empty(Synchronize(app, SynchronizationDirection.UploadFromDevice))
                Assert.Equal(600.0, CDbl(nvo.CovPeriod.Value)) ' the device's 17 70
                Assert.Equal(10.0, CDbl(nvo.CovMinSendTime.Value)) ' 00 64
                Assert.Equal(6.0, CDbl(pid.ProportionalBand.Value))
                Assert.Equal(240.0, CDbl(pid.IntegralTime.Value))
            End Sub)
    End Sub

    ''' <summary>The Constants viewer's Configure...: the resource tree, closed with OK.</summary>
    Friend Shared Sub ConfigureAndOK(app As GplApplication)
        Dim poll As New Timer() With {.Interval = 100}
        AddHandler poll.Tick, Sub()
                                  Dim tree = Application.OpenForms.OfType(Of Braretix.Network.Win.ObjectTree.ObjectTreeDisplayer)().FirstOrDefault(Function(f) f.Visible)
                                  If tree Is Nothing Then Return
                                  poll.Stop()
                                  CType(tree.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                              End Sub
        poll.Start()
        Dim viewer = app.ResourcesViewer.ResourceViewers.OfType(Of UIPlatforms.ResourceViewers.ResourceViewGrid)().Single(Function(v) v.ViewerName = "Constants")
        GetType(UIPlatforms.ResourceViewers.ResourceViewGrid).GetMethod("OnContextMenuToolClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(viewer, {viewer.GetContextMenuItem("Configure")})
    End Sub

    ''' <summary>Synchronize in one direction as the wizard runs it: the failed tasks' names and exceptions.</summary>
    Friend Shared Function Synchronize(app As GplApplication, direction As SynchronizationDirection) As List(Of String)
        Dim manager = New Braretix.Gpl.Model.Synchronization.DefaultSynchronizationManagerCreator().CreateSynchronizationManager(app.DevicePlatform)
        manager.SetResourceManager(app.ProjectManager.Project.ResourceManager)
        manager.Direction = direction
        manager.InitializeTasks()
        manager.Run()
        Return manager.Tasks.Where(Function(t) t.HasBeenRun AndAlso Not t.RunResult.Success).Select(Function(t) t.TaskName & ": " & t.RunResult.Exception.ToString()).ToList()
    End Function

End Class
