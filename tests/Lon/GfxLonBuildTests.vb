Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>
''' GFX's main window (038) connected to the LNS stand-in's network (stubs/LNS) as its "LNS" server type (019) connects:
''' the network's devices get the platform their program id names (032), and a program drawn on the sheet is built for it.
''' </summary>
Public Class GfxLonBuildTests

    <Fact>
    Public Sub ANeuronChipProgramIsBuilt()
        BuildOn("Controller1", GetType(Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform),
                GetType(Braretix.Gpl.Model.Shapes.Blocks.NetworkVariableInput), GetType(Braretix.Gpl.Model.Shapes.Blocks.NetworkVariableOutput))
    End Sub

    <Fact>
    Public Sub AShortStackProgramIsBuilt()
        BuildOn("Controller2", GetType(Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform),
                GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableInput), GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableOutput))
    End Sub

    ''' <summary>
    ''' Build And Send to the ShortStack controller over LonWorks AX: the program's code lands in the device's code file, the
    ''' device's program loader taking the download's requests; a second send after a change sends the changed code.
    ''' </summary>
    <Fact>
    Public Sub AShortStackProgramIsSentAndSentAgainAfterAChange()
        WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                Dim blocks = {GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableInput), GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableInput),
                              GetType(Braretix.Gpl.Model.Shapes.Blocks.Add), GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableOutput),
                              GetType(Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableOutput)}.Select(Function(t) CType(Activator.CreateInstance(t), Braretix.Gpl.Model.Shapes.Blocks.Block)).ToList()
                For Each block In blocks.Take(4)
                    sheet.Shapes.Add(block)
                Next
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(0).OutputPorts(0), blocks(2).InputPorts("Input1"))
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(1).OutputPorts(0), blocks(2).InputPorts("Input2"))
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(2).OutputPorts(0), blocks(3).InputPorts(0))
                Dim firstCode As Byte() = SendAndReadBack(app)
                ' The change: a second network variable output of the sum.
                sheet.Shapes.Add(blocks(4))
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(2).OutputPorts(0), blocks(4).InputPorts(0))
                Assert.NotEqual(firstCode, SendAndReadBack(app))
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    ''' <summary>
    ''' Build And Send to the ShortStack controller over LonWorks AX of a program that builds but whose code is larger than the
    ''' device's code file takes: the send fails and the device's program loader goes on running its program.
    ''' </summary>
    <Fact>
    Public Sub CodeTooLargeForTheShortStackControllerLeavesItsProgramRunning()
        WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                Dim input As New Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableInput(), output As New Braretix.Gpl.Model.Shapes.Blocks.ShortStack.ShortStackNetworkVariableOutput()
                sheet.Shapes.Add(input)
                sheet.Shapes.Add(output)
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(AddChainOfAdditions(sheet, input.OutputPorts(0), 700), output.InputPorts(0))
                Assert.False(app.CompileProject(True, False, True))
                Dim compiler = app.DevicePlatform.Compiler
                Assert.True(compiler.Output.CompilationSucceeded)
                Assert.True(compiler.Output.CodeSize > compiler.MaximumCodeSize)
                Dim status = CType(CType(CType(app.DevicePlatform, Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform).GetProgramObject(), Braretix.Network.Data.Lon.ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=nvoProgramStatus", False), Braretix.Network.Data.Lon.INetworkVariable)
                status.Refresh()
                Assert.Equal(Braretix.Gpl.Model.Platforms.ShortStack.ShortStackProgramState.Running, CType(CType(status.RootFieldNode.GetNodeFromPath("state"), Braretix.Network.Data.Lon.Drf.EnumTreeNode).NumericValue, Braretix.Gpl.Model.Platforms.ShortStack.ShortStackProgramState))
            End Sub)
    End Sub

    ''' <summary>Build And Send, then the code the build made, as the device's code file (the template's CompiledCode entry) holds it.</summary>
    Private Shared Function SendAndReadBack(app As GplApplication) As Byte()
        Assert.True(app.CompileProject(True, False, True))
        Dim code As Byte() = CType(app.DevicePlatform.Compiler.Output, Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput).ByteCode
        Dim file As New Braretix.Network.Data.Lon.FileTransfer With {.FileIndex = 1, .StartPosition = 0, .ReadBufferLength = code.Length}
        app.DevicePlatform.Device.GetService(Of Braretix.Network.Data.Lon.ILonService)().ReadFtpFile(file)
        Assert.Equal(code, file.Data.Take(code.Length))
        Return code
    End Function

    ''' <summary>A program of two network variable inputs added into a network variable output, built with its statistics.</summary>
    Private Shared Sub BuildOn(deviceName As String, platformType As Type, inputType As Type, outputType As Type)
        WithGfxOn(deviceName, Nothing,
            Sub(app, main, dialogs)
                Assert.IsType(platformType, app.DevicePlatform)
                ' The NeuronChip device version, read from the node object's version properties (165, 166).
                If TypeOf app.DevicePlatform Is Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform Then Assert.Equal(New Version(3, 20), app.DevicePlatform.DeviceVersion)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                Dim blocks = {inputType, inputType, GetType(Braretix.Gpl.Model.Shapes.Blocks.Add), outputType}.Select(Function(t) CType(Activator.CreateInstance(t), Braretix.Gpl.Model.Shapes.Blocks.Block)).ToList()
                For Each block In blocks
                    sheet.Shapes.Add(block)
                Next
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(0).OutputPorts(0), blocks(2).InputPorts("Input1"))
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(1).OutputPorts(0), blocks(2).InputPorts("Input2"))
                Braretix.Gpl.Model.Shapes.Blocks.Block.CreateLink(blocks(2).OutputPorts(0), blocks(3).InputPorts(0))
                Dim built = app.CompileProject(False, False, True)
                Application.DoEvents()
                Assert.Empty(dialogs)
                Assert.True(built, If(built, "", String.Join(Environment.NewLine, app.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message))))
                Assert.DoesNotContain(app.DevicePlatform.Compiler.Output.Errors, Function(e) e.Severity = Braretix.Gpl.Model.Compilation.ErrorSeverity.Critical)
                Dim statistics = CType(main.Controls.Find("lvwStatistics", True).Single(), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToList()
                Assert.Contains(statistics, Function(line) line.StartsWith("Code space usage:"))
            End Sub)
    End Sub

    ''' <summary>WithGfxOn the BCP stand-in's LON station (LonStandIn.xml): Controller2 reached over LonWorks AX.</summary>
    Friend Shared Sub WithGfxOnLonWorksAX(action As Action(Of GplApplication, Forms.Main, List(Of String)))
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            WithGfxOn("Controller2", ShortStackPidLoopTests.LonWorksAX(port), action)
        Finally
            standIn.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' GFX's main window connected to the LNS stand-in's network as the server connection dialog connects it, with the device
    ''' picked as the device prompt picks it; a window the program opens is closed and its title handed to the action. The trend
    ''' log settings and the discovered device templates GFX writes are held (HeldWrites).
    ''' </summary>
    Friend Shared Sub WithGfxOn(deviceName As String, connection As Func(Of IDirectConnectionHandler), action As Action(Of GplApplication, Forms.Main, List(Of String)))
        WithTrendLogSettingsHeld(Sub() WithDiscoveredTemplatesHeld(Sub() GfxOn(deviceName, connection, action)))
    End Sub

    Private Shared Sub GfxOn(deviceName As String, connection As Func(Of IDirectConnectionHandler), action As Action(Of GplApplication, Forms.Main, List(Of String)))
        ' The LON XML device templates GFX's LON starter registers from the Templates\Lon folder beside the program.
        Braretix.Network.Data.Lon.LonXmlDeviceTemplateManager.RegisterTemplateFolder(Path.Combine(ProgramRun.Beside(""), "Templates", "Lon"))
        ' The LON starter's plug-in info takes the program's version: the domain is given a program as in LonConnectionTests.
        GetType(LonConnectionTests).GetMethod("GiveTheDomainAProgram", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        Try
            ' As the program starts: the ODM information (company and product names) first, then OnStartingApplication.
            GetType(GplApplicationRuntimeManager).GetMethod("SetOdmInformation", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            connected.SetValue(runtime, Nothing)
            Using handler = CType(If(connection, Function() New LnsConnectionHandler())(), Control), main As New Forms.Main(), guard As New Timer() With {.Interval = 3000}
                Dim dialogs As New List(Of String)
                Dim seen As New List(Of Form)
                AddHandler guard.Tick, Sub()
                                           ' A window is closed once it was open at the tick before: one the test answers itself (a busy
                                           ' machine may run this tick before the test's) is left to the test.
                                           Dim open = Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                           For Each dialog In open.Where(Function(f) seen.Contains(f))
                                               dialogs.Add(dialog.Text)
                                               dialog.Close()
                                           Next
                                           seen = open
                                       End Sub
                guard.Start()
                main.Show()
                Application.DoEvents()
                ' The LonWorks folder of the LNS stand-in as an installed LNS gives it: its types folder holds the standard resource files.
                Braretix.Network.Data.Lon.Drf.DrfManager.LdrfCatalogFilePath = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "LNS", "bin", "Debug", "LonWorks", "types"))
                If connection Is Nothing Then
                    CType(handler, IDirectConnectionHandler).Initialize()
                    handler.Controls.Find("cbNetwork", True).Single().Text = "StandInNetwork"
                End If
                Dim server = CType(handler, IDirectConnectionHandler).Connect(runtime)
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                Dim device As IDevice
                Using explorer As New NetworkExplorer()
                    explorer.RootObject = server
                    explorer.LoadTreeView()
                    device = explorer.GetAllEntitiesOfType(Of IDevice)(server).Single(Function(d) d.Name = deviceName)
                End Using
                dialogs.Clear() ' GFX's device prompt after the connection, closed: the device is picked below as the prompt picks it
                app.ConnectToDevice(device, True, True, True)
                Application.DoEvents()
                Assert.Empty(dialogs)
                Try
                    action(app, main, dialogs)
                Finally
                    app.ConnectToDevice(Nothing, False, False, False)
                    CType(server, IEventSynchronizable).Synchronizer = Nothing ' as GFX's stop does before it closes the server
                    GetType(GplApplication).GetField("m_ClosingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app, True) ' the stop's too: a lost connection reported after is let be
                    server.CloseConnection()
                End Try
            End Using
        Finally
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
        End Try
    End Sub

End Class
