Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

''' <summary>
''' GFX's Build And Send against the device emulator (017, model Emulator) with a program that does not build, and against
''' the BCP stand-in's BACnet controller with a program too large for it: the program the device runs goes on.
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

    ''' <summary>
    ''' Build And Send to the BCP stand-in's BACnet controller (Controller1, over BACnet AX) of a program that builds but
    ''' whose code is larger than the device's code file takes: the send fails and the program the device runs goes on.
    ''' </summary>
    <Fact>
    Public Sub CodeTooLargeForTheBacnetControllerLeavesItsProgramRunning()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Try
            Using server As New BacnetObjectServer() With {.AutoLoadNetworkTree = True}
                server.Open(New Net.IPEndPoint(Net.IPAddress.Loopback, port), "admin", "admin")
                Dim device = server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1")
                Dim platform As New Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform(device, Nothing)
                Dim project As New Project()
                project.SetDevicePlatform(platform)
                Dim sheet As New DrawingDocument("Main")
                project.Documents.Add(sheet)
                Dim start As New InternalConstantNumeric(0)
                sheet.Shapes.Add(start)
                Dim last = AddChainOfAdditions(sheet, start.OutputPorts(0), 700)
                Dim analogValue As New Braretix.Gpl.Model.Shapes.Blocks.Bacnet.BacnetAnalogValue()
                sheet.Shapes.Add(analogValue)
                Block.CreateLink(last, CType(analogValue.InputPorts("Input"), IInputPort))
                Dim compiler = platform.CreateCompiler()
                compiler.CompileProject(project)
                Assert.True(compiler.Output.CompilationSucceeded, String.Join(Environment.NewLine, compiler.Output.Errors.Select(Function(e) e.Message)))
                Assert.True(compiler.Output.CodeSize > compiler.MaximumCodeSize)

                Assert.Throws(Of Braretix.Gpl.Model.Compilation.CompiledCodeTooLargeException)(Sub() platform.CreateOutputSender().SendCompilationOutputToDevice(compiler.Output, platform, project))
                Dim service = device.GetService(Of IBacnetService)()
                Assert.Equal("Running", service.ReadObjectProperty(New ObjectIdentifier(ObjectType.Program, 1), PropertyIdentifier.ProgramState, GetType(ProgramState)).ToString())
            End Using
        Finally
            standIn.Kill()
        End Try
    End Sub

End Class
