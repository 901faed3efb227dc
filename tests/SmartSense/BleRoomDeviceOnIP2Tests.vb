Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense

''' <summary>A BLE Room Device (037) dropped on an IP2 sheet, built and sent to the IP2 controller stand-in with the IP2 plug-ins loaded.</summary>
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

            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
