Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

''' <summary>
''' GFX's Build And Send against the device emulator (017, model Emulator) with a program that does not build: the
''' program the device runs goes on.
''' </summary>
Public Class FailedBuildAndSendTests

    <Fact>
    Public Sub AFailedBuildLeavesTheDevicesProgramRunning()
        Using session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}")
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            Dim first As New InternalConstantNumeric(3.25), second As New InternalConstantNumeric(4.5), add As New Add(), analogValue As New IP.BacnetIPAnalogValue()
            For Each shape In New Block() {first, second, add, analogValue}
                sheet.Shapes.Add(shape)
            Next
            Block.CreateLink(first.OutputPorts(0), add.InputPorts("Input1"))
            Block.CreateLink(second.OutputPorts(0), add.InputPorts("Input2"))
            Block.CreateLink(add.OutputPorts(0), analogValue.InputPorts("Input"))
            session.App.SendToDevice() ' Build And Send
            Dim presentValue = Function()
                                   Using client = session.Client()
                                       Dim bytes = client.DownloadData(session.Url & "/v1/protocols/bacnet/local/objects/analogValue/1/properties/presentValue/-1/bin")
                                       Return BitConverter.ToSingle(bytes.Skip(1).Take(4).Reverse().ToArray(), 0)
                                   End Using
                               End Function
            Assert.True(EmulatorGfxSession.WaitFor(Function() presentValue() = 7.75F, 30))
            add.OutgoingLinks.Single().Delete() ' Add's output unconnected
            session.App.SendToDevice()
            Assert.False(session.App.DevicePlatform.Compiler.Output.CompilationSucceeded)
            Dim service = session.App.DevicePlatform.Device.GetService(Of IBacnetService)()
            Assert.Equal("Running", service.ReadObjectProperty(New ObjectIdentifier(ObjectType.Program, 1), PropertyIdentifier.ProgramState, GetType(ProgramState)).ToString())
            Assert.Equal(7.75F, presentValue())
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
