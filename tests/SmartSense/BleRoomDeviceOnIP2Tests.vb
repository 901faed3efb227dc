' Drops IP2 BLE room devices, each linked to an IP2 analog value, on the project's first sheet and
' runs Build And Send in the IP2 session. The second test duplicates three such devices through a
' code snippet built from every shape on the sheet. It waits for the task manager to finish
' configuring the copies, then requires six modules indexed 0 to 5, each resource owned by its own
' block, before the build.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense

''' <summary>BLE Room Devices (037) dropped on an IP2 sheet, and copied, built and sent to the IP2 controller stand-in with the IP2 plug-ins loaded.</summary>
Public Class BleRoomDeviceOnIP2Tests

    <Fact>
    Public Sub ABleRoomDeviceDroppedOnAnIP2SheetIsBuiltAndSent()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            Dim roomDevice = CType(New IP2SmartSenseModule().Clone(), Block) ' as the drop copies the toolbox's block
            Dim value As New IP2.IP2BacnetAnalogValue()
            sheet.Shapes.Add(roomDevice)
            sheet.Shapes.Add(value)
            Block.CreateLink(roomDevice.OutputPorts("SpaceTemp"), value.InputPorts("Input"))

            ' The failure message joins the compiler's error messages, so a failed build reports
            ' its reasons.
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ACopyOfThreeBleRoomDevicesTakesItsOwnModulesAndIsBuiltAndSent()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Dim project = session.App.ProjectManager.Project
            Dim sheet = project.Documents.OfType(Of DrawingDocument)().First()
            ' Three devices here give modules with indexes 0 to 2 before the duplicate is made.
            For i = 1 To 3
                Dim roomDevice = CType(New IP2SmartSenseModule().Clone(), Block)
                Dim value As New IP2.IP2BacnetAnalogValue()
                sheet.Shapes.Add(roomDevice)
                sheet.Shapes.Add(value)
                Block.CreateLink(roomDevice.OutputPorts("SpaceTemp"), value.InputPorts("Input"))
            Next
            Dim failed As New List(Of String)
            ' The copies are configured by tasks of the project's task manager. Each task that
            ' ends in ErrorOccured is recorded by name so the test can require that none failed.
            AddHandler project.TaskManager.TaskStateChanged, Sub(sender, e)
                                                                 If e.Task.TaskState = TaskState.ErrorOccured Then failed.Add(e.Task.Name)
                                                             End Sub

            ' Ctrl+A, then Ctrl+D as Edit > Duplicate makes one copy, with the toolbar's Auto Increment Number on
            CodeLibrary.CodeSnippetPlaceHolder.BuildFromObjects(New Shapes.GraphicalObjectCollection(sheet.Shapes.OfType(Of Shapes.IGraphicalObject)()), project.DevicePlatform).AddCodeSnippetInDrawingDocument("Copy", sheet, New Drawing.Point(0, 300), True, True, True, New Commands.CompositeCommand(), False, False)
            ' The wait requires both an empty task list and no task being processed. An empty list
            ' alone could pass while the last task is still running. 30 is the limit passed to
            ' WaitFor.
            Assert.True(EmulatorGfxSession.WaitFor(Function() project.TaskManager.Tasks.Count = 0 AndAlso Not project.TaskManager.IsProcessingTasks, 30)) ' the copies are configured in the controller
            Assert.Empty(failed)

            ' Modules and IP2 analog values are gathered together. Six modules must now exist,
            ' indexed 0 to 5: the three originals and three copies with indexes of their own.
            Dim resources = project.ResourceManager.GetResources(Of ConfigurableResource)(True).Where(Function(r) TypeOf r Is SmartSenseModuleResource OrElse TypeOf r Is IP2.IP2BacnetAnalogValueResource).ToList()
            Assert.Equal({0, 1, 2, 3, 4, 5}, resources.OfType(Of SmartSenseModuleResource)().Select(Function(m) m.Index))
            ' Every module and value resource must have exactly one user, and that user must be a
            ' block, so no copy shares a resource with its original.
            Assert.All(resources, Sub(r) Assert.IsAssignableFrom(Of Block)(r.ResourceUsers.Single().User)) ' each with its block
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
