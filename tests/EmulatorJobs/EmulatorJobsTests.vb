' Tests the IP jobs against a freshly started emulator process, each one opening its own session
' and, in most tests, building the same program through AddProgram: 3.25 plus 4.5 feeding an
' analog value, so 7.75 is the value looked for. Results are checked on the device side, over the
' emulator's REST API and over the BACnet service, and most tests finish by requiring that the
' session's guard closed no dialog. The device information test answers its modal dialog itself
' from a timer, and the debugging test runs inside WithTrendLogSettingsHeld.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP

''' <summary>
''' GFX's IP jobs against the device emulator (017, model Emulator), from GFX's connection on: the program is built and
''' sent, the device runs it; the project is synchronized and saved to the device; device information; live debugging.
''' </summary>
Public Class EmulatorJobsTests

    ''' <summary>
    ''' The session fills the {0} in each test's argument string with its free port.
    ''' </summary>
    Private Const Emulator As String = "BraretixEmulatorDeviceRunner.exe"

    ''' <summary>3.25 + 4.5 → Add → Analog Value on the session's sheet.</summary>
    Private Shared Function AddProgram(session As EmulatorGfxSession) As Add
        ' First throws if the project has no drawing document.
        Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
        Dim first As New InternalConstantNumeric(3.25), second As New InternalConstantNumeric(4.5), add As New Add()
        Dim analogValue As New IP.BacnetIPAnalogValue()
        For Each shape In New Block() {first, second, add, analogValue}
            sheet.Shapes.Add(shape)
        Next
        Block.CreateLink(first.OutputPorts(0), add.InputPorts("Input1"))
        Block.CreateLink(second.OutputPorts(0), add.InputPorts("Input2"))
        Block.CreateLink(add.OutputPorts(0), analogValue.InputPorts("Input"))
        ' The Add is returned so that callers can link further blocks to its output.
        Return add
    End Function

    ''' <summary>The analog value's present value as the emulator's REST API encodes it (a BACnet application-tagged real).</summary>
    Private Shared Function RestPresentValue(session As EmulatorGfxSession) As Single
        Using client = session.Client()
            Dim bytes = client.DownloadData(session.Url & "/v1/protocols/bacnet/local/objects/analogValue/1/properties/presentValue/-1/bin")
            ' After the one tag byte come four big-endian bytes. They are reversed for
            ' BitConverter on a little-endian machine: 7.75 arrives as 40 F8 00 00 and becomes 00
            ' 00 F8 40.
            Return BitConverter.ToSingle(bytes.Skip(1).Take(4).Reverse().ToArray(), 0)
        End Using
    End Function

    <Fact>
    Public Sub TheSentProgramsAnalogValueReadsTheSum()
        Using session As New EmulatorGfxSession(Emulator, "-m Emulator -a 127.0.0.1 -p {0}")
            AddProgram(session)
            ' If the build fails, the message lists the titles of the dialogs the guard closed.
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.Dialogs))
            ' The value appears only once the device runs the sent program, so this polls for up
            ' to 30 seconds while pumping messages.
            Assert.True(EmulatorGfxSession.WaitFor(Function() RestPresentValue(session) = 7.75F, 30), "REST: " & RestPresentValue(session))
            Dim service = session.App.DevicePlatform.Device.GetService(Of IBacnetService)()
            ' This reads the same value over BACnet, cross-checking the REST reading.
            Assert.Equal(7.75F, CSng(service.ReadObjectProperty(New ObjectIdentifier(ObjectType.AnalogValue, 1), PropertyIdentifier.PresentValue, GetType(Single))))
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub SynchronizeAndSaveProjectThenTheProjectIsReadBackFromTheDevice()
        Using session As New EmulatorGfxSession(Emulator, "-m Emulator -a 127.0.0.1 -p {0}")
            Dim add = AddProgram(session)
            Assert.True(session.App.CompileProject(True, True, True))
            ' A second analog value, as the resource tree's Add action adds it, and a block of it on the sheet, fed by the Add.
            Dim resources = session.App.ProjectManager.Project.ResourceManager
            ' The resource takes the first free index; the analogValue/2 request further down
            ' relies on it being 2.
            resources.AddResourceInfo(session.App.DevicePlatform.CreateResource(GetType(BacnetIPAnalogValueResource), resources.GetFirstResourceIndex(GetType(BacnetIPAnalogValueResource), True)))
            Dim second As New IP.BacnetIPAnalogValue()
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(second)
            Block.CreateLink(add.OutputPorts(0), second.InputPorts("Input"))
            ' Synchronize, as the wizard runs it: the platform's manager writes the project to the device.
            Dim manager = New Synchronization.DefaultSynchronizationManagerCreator().CreateSynchronizationManager(session.App.DevicePlatform)
            manager.SetResourceManager(session.App.ProjectManager.Project.ResourceManager)
            manager.Direction = SynchronizationDirection.DownloadToDevice
            manager.InitializeTasks()
            manager.Run()
            ' Only tasks that ran and failed are collected, with their exceptions, so the
            ' assertion message names each one.
            Dim failed = manager.Tasks.Where(Function(t) t.HasBeenRun AndAlso Not t.RunResult.Success).Select(Function(t) t.TaskName & ": " & t.RunResult.Exception.ToString()).ToList()
            Assert.True(failed.Count = 0, String.Join(Environment.NewLine, failed))
            Assert.True(session.App.SaveProject())
            Using client = session.Client()
                Assert.NotEmpty(client.DownloadData(session.Url & "/v1/protocols/bacnet/local/objects/analogValue/2/properties/presentValue/-1/bin")) ' the device has loaded it
            End Using
            ' The project is read back from the device, not taken from the copy in memory.
            Dim readBack = CType(session.App.DevicePlatform, IPPlatform).GetProjectFromServer(False)
            Assert.Single(readBack.Documents.OfType(Of DrawingDocument)().SelectMany(Function(d) d.Shapes.OfType(Of Add)()))
            ' Two analog value resources means the second block used the resource added above, not
            ' a third one.
            Assert.Equal(2, readBack.ResourceManager.GetResources(Of BacnetIPAnalogValueResource)(True).Count) ' the block took the added one
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceInformationShowsTheEmulatorsData()
        Using session As New EmulatorGfxSession(Emulator, "-m Emulator -a 127.0.0.1 -p {0}")
            Dim shown As New Dictionary(Of String, String)
            ' DisplayDeviceInformation does not return while its dialog is open, so a WinForms
            ' timer, whose ticks run in that dialog's message loop, reads and closes it. At 100 ms
            ' it acts before the session's 3-second guard, which would otherwise close the dialog
            ' and record it in Dialogs.
            Dim poll As New System.Windows.Forms.Timer() With {.Interval = 100}
            AddHandler poll.Tick, Sub()
                                      Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of Braretix.Gpl.UI.UIPlatforms.IP.BacnetIPDeviceInformation)().FirstOrDefault(Function(f) f.Visible)
                                      If form Is Nothing Then Return
                                      ' Stopping first keeps a later tick from handling the same
                                      ' dialog again.
                                      poll.Stop()
                                      For Each name In {"txtModelName", "txtVersion"}
                                          shown(name) = form.Controls.Find(name, True).Single().Text
                                      Next
                                      Dim ok = DirectCast(form.Controls.Find("btnOK", True).Single(), System.Windows.Forms.Button)
                                      ' This is True only if the button lies inside its parent's
                                      ' client area and the parent lies inside the form's.
                                      shown("OK") = (ok.Parent.ClientRectangle.Contains(ok.Bounds) AndAlso form.ClientRectangle.Contains(ok.Parent.Bounds)).ToString()
                                      ok.PerformClick()
                                  End Sub
            poll.Start()
            session.App.DisplayDeviceInformation() ' Tools › Device Information
            ' This line is reached only after OK has closed the dialog.
            poll.Dispose()
            Assert.Equal("Emulator (Emulator)", shown("txtModelName"))
            Assert.Equal("2.0", shown("txtVersion"))
            Assert.Equal("True", shown("OK")) ' the OK button is in the dialog's sight
        End Using
    End Sub

    <Fact>
    Public Sub LiveDebuggingShowsTheOutputsTheWatchListAndTheLiveTrendLog()
        WithTrendLogSettingsHeld(AddressOf DebugWithALiveTrendLog) ' the trend log window saves its settings as the session closes it
    End Sub

    Private Sub DebugWithALiveTrendLog()
        Using session As New EmulatorGfxSession(Emulator, "-m Emulator -a 127.0.0.1 -p {0}")
            Dim add = AddProgram(session)
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            ' Both the Monitor and the LiveTrendLog take the Add's output.
            Dim monitor As New Monitor(), trend As New LiveTrendLog()
            sheet.Shapes.Add(monitor)
            sheet.Shapes.Add(trend)
            Block.CreateLink(add.OutputPorts(0), monitor.InputPorts(0))
            Block.CreateLink(add.OutputPorts(0), trend.InputPorts(0))
            monitor.WatchVariableName = "Sum" ' into the watch list
            Dim trended As New List(Of Double)
            ' Only the first Y value of each received sample is kept.
            AddHandler trend.LiveTrendLogValueReceived, Sub(sender, e) trended.Add(e.YValues(0))
            Assert.True(session.App.CompileProject(True, True, True))

            session.App.StartDebugging() ' Debug › Start
            Dim debugger = session.App.DevicePlatform.Debugger
            ' This invokes the same action the object's menu offers; Single throws if that action
            ' is missing or appears twice.
            ObjectActionManager.GetActionsForObject(trend).Single(Function(a) a.Text = "View Live Trend Log...").InvokeAction(trend)
            Dim view = System.Windows.Forms.Application.OpenForms.OfType(Of Braretix.Gpl.UI.Forms.TrendLogView)().Single()
            Dim watch = session.App.ProjectManager.Project.WatchList.GetPointFromVariableName("Sum")
            ' The ?. makes the first check fail while no debug value has arrived yet. A series
            ' Count above 1 requires at least two samples in the trend view.
            Assert.True(EmulatorGfxSession.WaitFor(Function() debugger.GetDebugPointValue(add.OutputPorts(0))?.NumericValue = 7.75 AndAlso watch.LastValueReceived = 7.75F AndAlso trended.Contains(7.75) AndAlso view.TrendLogManager.Series(0).Count > 1, 30),
                        String.Join(Environment.NewLine, session.Dialogs))
            ' A condition that is always False makes WaitFor pump messages for the full 3 seconds,
            ' so the next line checks that debugging is still active afterwards.
            EmulatorGfxSession.WaitFor(Function() False, 3) ' the session goes on
            Assert.True(debugger.Active)
            session.App.StopDebugging() ' Debug › Stop
            Assert.False(debugger.Active)
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
