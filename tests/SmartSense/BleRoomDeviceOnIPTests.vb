Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

''' <summary>BLE Room Devices (035) dropped on an IP sheet, built and sent to the device emulator (-m Emulator) with the SmartSense plug-ins loaded.</summary>
Public Class BleRoomDeviceOnIPTests

    <Fact>
    Public Sub ThreeBleRoomDevicesTakeTheirOwnModulesAndAreBuiltAndSentEachToItsOwnFile()
        Using session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}", "RALNEZO.Gpl.*SmartSense*.dll")
            DropRoomDevices(session, 3)

            Dim modules = session.App.ProjectManager.Project.ResourceManager.GetResources(Of SmartSenseModuleResource)(True)
            Assert.Equal({0, 1, 2}, modules.Select(Function(m) m.Index))
            Assert.All(modules, Sub(m) Assert.IsType(Of SmartSenseModule)(m.ResourceUsers.Single().User))
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))
            Dim folder = Path.Combine(session.Home, ".config", "Braretix", "Emulator", "Emulator", "bacnet", "configuration", "smartSenseModules")
            For number = 1 To 3
                Assert.Contains("<ResourceNumber>" & number & "</ResourceNumber>", File.ReadAllText(Path.Combine(folder, "ssm" & number & ".xml")))
            Next
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    ''' <summary>Room devices dropped on the sheet, each linked to an analog value of its space temperature.</summary>
    Private Shared Sub DropRoomDevices(session As EmulatorGfxSession, count As Integer)
        Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
        For i = 1 To count
            Dim roomDevice = CType(New SmartSenseModule().Clone(), Block) ' as the drop copies the toolbox's block
            Dim value As New IP.BacnetIPAnalogValue()
            sheet.Shapes.Add(roomDevice)
            sheet.Shapes.Add(value)
            Block.CreateLink(roomDevice.OutputPorts("SpaceTemp"), value.InputPorts("Input"))
        Next
    End Sub

End Class
