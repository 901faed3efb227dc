' Runs the application's IP2 jobs against an emulated IP2 controller reached through
' EmulatorGfxSession. Each test builds or saves a project through session.App, then checks what
' the controller side reports. Change detection goes through the project's global
' IP2ChangeDetectionManager, either requested directly or started by the project load on a
' reconnect. GetProjectFromServer reads the saved project back. RenameOnDevice renames the analog
' value on the controller, and each detection test expects exactly one change detail pairing the
' project's name with the new one.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>
''' GFX's IP2 jobs against the IP2 controller stand-in (stubs/IP2Rest): a program is sent, and a change made on the
''' controller is found by GFX's change detection (034), also at a reconnect's project load, and the project saved to the controller is read back from it.
''' </summary>
Public Class IP2StandInJobsTests

    <Fact>
    Public Sub TheSentProgramsConfigurationChangedOnTheControllerIsDetected()
        ' The session is built on the temporary folder, so it is declared second and, by the Using
        ' rules, disposed first.
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            ' 3.25 + 4.5 feeds the one analog value block added here, which the final assertion
            ' expects to be named Analog Value 1.
            Dim first As New InternalConstantNumeric(3.25), second As New InternalConstantNumeric(4.5), add As New Add()
            Dim analogValue As New IP2.IP2BacnetAnalogValue()
            For Each shape In New Block() {first, second, add, analogValue}
                sheet.Shapes.Add(shape)
            Next
            Block.CreateLink(first.OutputPorts(0), add.InputPorts("Input1"))
            Block.CreateLink(second.OutputPorts(0), add.InputPorts("Input2"))
            Block.CreateLink(add.OutputPorts(0), analogValue.InputPorts("Input"))
            ' Detection needs a compiled and sent project; any dialog texts are joined into the
            ' failure message, so a failed compile shows why.
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.Dialogs))
            Assert.Empty(session.Dialogs)

            Dim manager = IP2ChangeDetectionManager.GetOrCreateGlobalInstance(session.App.ProjectManager.Project)
            ' The first detection runs right after sending, so no result may carry a change; this
            ' is the baseline for the rename below.
            Dim same = manager.RequestDetection()
            same.WaitForCompletion()
            Assert.Null(same.Error)
            Assert.All(same.Results, Sub(r) Assert.Null(r.Change))

            ' On the controller, the analog value is renamed.
            session.RenameOnDevice("/v2/services/bacnet/local/objects/analog-value/1")
            ' The same manager is asked again, and the new request's results reflect the
            ' controller after the rename.
            Dim changed = manager.RequestDetection()
            changed.WaitForCompletion()
            Assert.Null(changed.Error)
            ' The inner Single requires exactly one result with a change, and the outer Single
            ' requires that change to hold exactly one detail.
            Dim detail = Assert.Single(Assert.Single(changed.Results, Function(r) r.Change IsNot Nothing).Change.Details)
            Assert.Equal({"Analog Value 1", "Renamed on the controller"}, {detail.ProjectValue, detail.DeviceValue})
        End Using
    End Sub

    <Fact>
    Public Sub OnAReconnectChangeDetectionAtLoadReportsAChangeMadeOnTheController()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            Dim constant As New InternalConstantNumeric(1), value As New IP2.IP2BacnetAnalogValue()
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(constant)
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(value)
            Block.CreateLink(constant.OutputPorts(0), value.InputPorts("Input"))
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.Dialogs))
            ' Saving puts the project on the controller, where the reconnect's load reads it from.
            Assert.True(session.App.SaveProject(), String.Join(Environment.NewLine, session.Dialogs))
            session.RenameOnDevice("/v2/services/bacnet/local/objects/analog-value/1")
            ' Connected again (the viewers of the first connection are disposed): the project is read from the controller.
            Dim device = session.App.DevicePlatform.Device
            session.App.ConnectToDevice(Nothing, False, False, False)
            session.App.ConnectToDevice(device, True, True, True)
            ' No manager is created here; NotNull below checks that the reconnect's load left one
            ' for the loaded project.
            Dim manager = IP2ChangeDetectionManager.GetGlobalInstance(session.App.ProjectManager.Project)

            Assert.NotNull(manager)
            ' Detection at load runs by itself, so DetectionResults is polled until a change
            ' appears, with 60 as the limit passed to WaitFor.
            Assert.True(EmulatorGfxSession.WaitFor(Function() manager.DetectionResults.Any(Function(r) r.Change IsNot Nothing), 60), String.Join(Environment.NewLine, session.Dialogs))
            Dim detail = Assert.Single(manager.DetectionResults.Single(Function(r) r.Change IsNot Nothing).Change.Details)
            Assert.Equal({"Analog Value 1", "Renamed on the controller"}, {detail.ProjectValue, detail.DeviceValue})
        End Using
    End Sub

    <Fact>
    Public Sub TheProjectSavedToTheControllerIsReadBackFromIt()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            ' Renaming the first sheet gives a value that only a round trip through the controller
            ' can bring back.
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Name = "Saved on the controller"
            Assert.True(session.App.SaveProject(), String.Join(Environment.NewLine, session.Dialogs)) ' File > Save > Save Project
            Assert.Empty(session.Dialogs)
            ' The project is read from the controller apart from the open one, so a matching sheet
            ' name shows the save reached it.
            Dim readBack = session.App.DevicePlatform.GetProjectFromServer()
            Assert.Equal("Saved on the controller", readBack.Documents.OfType(Of DrawingDocument)().First().Name)
        End Using
    End Sub

End Class
