' Tests the GFX program's IP2 resource tree end to end in one xUnit test. It starts the IP2Rest
' stub under mono on a free port, connects through the REST connection dialog, and adds, edits and
' deletes resources through the tree's own actions. It then accepts the tree, waits for the
' project's tasks to write to the controller, and reads the analog value back over BACnet. After
' that it exports the project, closes it, imports the file again and checks that the edits
' survived, and finally edits the schedule in the Scheduler window. The extension registries, the
' plugin starter list and the runtime's connected-event field are copied before the Try, changed
' by reflection inside it, and put back in the Finally.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>
''' GFX's IP2 resource tree, connected over REST to the IP2 controller stand-in (stubs/IP2Rest), edited as a user edits it:
''' value objects and one resource of each IP2 plug-in family added and edited, OK accepted, the project saved and opened again.
''' </summary>
Public Class ResourceTreeIP2Tests

    <Fact>
    Public Sub ResourcesAddedAndEditedInTheTreeAreInTheReopenedProject()
        ' Instance and Static together let one flag set reach both private instance members (such
        ' as m_MainUI) and private shared ones (such as _RegisteredExtensionTypes and
        ' ReadDeviceProfiles).
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        ' The EnOcean profiles are read once, from the Config folder beside the program: another test may have read them elsewhere.
        If Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Count = 0 Then
            GetType(Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager).GetMethod("ReadDeviceProfiles", Flags).Invoke(Nothing, {Path.Combine(ProgramRun.Beside(""), "Config", "WirelessSensors.xml")})
        End If
        ' These are the live shared lists, not copies, so the RemoveAll calls below change what
        ' the program sees: registries(0) belongs to Platform and registries(1) to UIPlatform.
        Dim registries = {GetType(Platform), GetType(UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        ' Snapshots taken before any change; the Finally refills the live lists from these.
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        Dim port As Integer = FreePort()
        ' UseShellExecute must be False for RedirectStandardOutput to work. The exe path climbs
        ' three folders up from the test output into stubs/IP2Rest.
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "IP2Rest", "bin", "Debug", "IP2Rest.exe")) & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the stub writes its first output line, so the connection below is only
        ' tried once the process is running and writing.
        standIn.StandardOutput.ReadLine()
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", Flags).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", Flags)
        Dim windows = connected.GetValue(runtime)
        ' A new GUID per run keeps repeated or parallel runs from sharing one export file; the
        ' Finally deletes it.
        Dim file = Path.Combine(Path.GetTempPath(), "tree-ip2-" & Guid.NewGuid().ToString("N") & ".gfx")
        Try
            registries(0).RemoveAll(Function(e) e.Item1 Is GetType(IP2Platform))
            registries(1).RemoveAll(Function(e) e.Item1 Is GetType(IP2UIPlatform))
            Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
            GetType(Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager).GetField("_Instance", Flags).SetValue(Nothing, Nothing)
            starterTypes.Clear()
            connected.SetValue(runtime, Nothing)
            ' The startup hook is invoked by hand, after the starter list was emptied and the
            ' connected event cleared.
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", Flags).Invoke(runtime, Nothing)
            Using handler As New RestConnectionHandler(), main As New Forms.Main()
                main.Show()
                ' Lets queued window messages run after Show, before the private m_MainUI field is
                ' read.
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "*.IP2.dll")
                IP2DeviceTemplateManager.Instance.ReloadTemplates()
                ' Initialize belongs to the interface, hence the cast. The dialog's text boxes are
                ' filled only after it has run.
                CType(handler, IDirectConnectionHandler).Initialize()
                ' Each pair is a control name and the text to type. Find searches nested controls,
                ' and Single fails if a name is missing or appears twice.
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                Assert.IsType(Of IP2UIPlatform)(app.UIPlatform)

                ' The resource tree as the platform's ShowObjectTree builds it, short of showing its (modal) window, whose group summaries
                ' read the objects' values from the controller.
                Using tree = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.IP.IPResourceConfigurationManager)
                    ' Every IP extension gets the tree and the project manager before any group is
                    ' looked up, as ShowObjectTree would do before showing it.
                    For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of UIPlatforms.IP.IPUIPlatformExtension)()
                        extension.CustomizeResourceTree(tree, app.ProjectManager)
                    Next
                    ' all walks the tree again on every call, so objects added or deleted by
                    ' actions show up in later lookups.
                    Dim all = Function() AllObjects(tree.DisplayableObjects).ToList()
                    ' A group may name the IP type its IP2 type stands for.
                    Dim group = Function(t As Type) all().OfType(Of DisplayableResourceGroup)().First(Function(g) g.ResourceType Is t OrElse g.ResourceType Is t.BaseType)
                    ' Runs the group's "Add" action with the group itself as the target.
                    Dim add = Sub(g As IDisplayableObject) g.Actions.GetActionByKey("Add").InvokeAction(g)
                    ' First throws if no group's type matches IP2BacnetAnalogValueResource or its
                    ' base type.
                    Dim values = group(GetType(IP2BacnetAnalogValueResource))
                    add(values)
                    ' Two values are added so that one can be deleted; kept must then hold exactly
                    ' these two.
                    add(values)
                    Dim kept = all().OfType(Of DisplayableResource)().Where(Function(d) TypeOf d.Resource Is IP2BacnetAnalogValueResource).ToList()
                    Assert.Equal(2, kept.Count)
                    kept(0).Rename("Supply Temperature")
                    Dim av = CType(kept(0).Resource, IP2BacnetAnalogValueResource)
                    av.Description = "Supply air"
                    av.DefaultValue.Value = 21
                    kept(1).Actions.GetActionByKey("Delete").InvokeAction(kept(1))

                    add(group(GetType(IP2EnOceanDeviceResource)))
                    ' Last picks the EnOcean device just added, in case the tree held one before.
                    Dim enOcean = CType(all().OfType(Of DisplayableResource)().Last(Function(d) TypeOf d.Resource Is IP2EnOceanDeviceResource).Resource, IP2EnOceanDeviceResource)
                    ' Both Single calls fail if the profile data has more than one group or more
                    ' than one "Rocker Switch".
                    enOcean.DeviceType.Value = Braretix.Gpl.Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups.Single().Devices.Single(Function(d) d.Name = "Rocker Switch").EquipmentProfileValue
                    enOcean.RepeatTime.Value = 2
                    add(group(GetType(IP2MBusDeviceResource)))
                    add(group(GetType(IP2ByteLightGroupResource)))
                    add(group(GetType(IP2SmartSenseModuleResource)))
                    add(group(GetType(IP2BacnetScheduleResource)))
                    Dim errors As New List(Of String)
                    For Each obj In all().OfType(Of ISupportsValidation)()
                        Try
                            obj.Validate()
                        Catch ex As Exception
                            errors.Add(CType(obj, IDisplayableObject).DisplayName & ": " & ex.Message)
                        End Try
                    Next
                    Assert.Empty(errors)
                    ' This commits the tree's changes to the project; the writes to the controller
                    ' follow as tasks of the project's task manager.
                    tree.SaveChanges(True) ' OK
                End Using
                ' The platform sends what changed to the controller: every task ends without error.
                Dim taskManager = app.ProjectManager.Project.TaskManager
                Dim failed As New List(Of String)
                Dim onStateChanged As TaskManager.TaskStateChangedEventHandler = Sub(sender, e)
                                                                                    If e.Task.TaskState = TaskState.ErrorOccured Then failed.Add(e.Task.Name)
                                                                                End Sub
                AddHandler taskManager.TaskStateChanged, onStateChanged
                ' Waits at most 60 seconds while tasks are queued or running. Messages are pumped
                ' every 100 ms so UI-thread handlers can run. On timeout the loop ends and the
                ' assertions run anyway.
                Dim until = Date.Now.AddSeconds(60)
                Do While (taskManager.Tasks.Count > 0 OrElse taskManager.IsProcessingTasks) AndAlso Date.Now < until
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Loop
                RemoveHandler taskManager.TaskStateChanged, onStateChanged
                Assert.Empty(failed)
                ' The group summary's BACnet reads (HandleRefresh) of the analog value the controller now holds.
                Dim written = app.ProjectManager.Project.ResourceManager.GetResources(GetType(IP2BacnetAnalogValueResource), True).Cast(Of IP2BacnetAnalogValueResource)().Single()
                ' Reads PresentValue and StatusFlags of the BACnet object this resource maps to,
                ' in one request through the device's BACnet service.
                Dim read = app.DevicePlatform.Device.GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)().CreateReadPropertyHelper().ReadObjectProperties(
                    {Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue, Braretix.Network.Data.Bacnet.PropertyIdentifier.StatusFlags}.Select(Function(p) New Braretix.Network.Data.Bacnet.ObjectPropertyReference(written.GetObjectIdentifier(), p)).ToList())
                ' The controller's present value must equal the default value of 21 set in the
                ' tree.
                Assert.Equal(21.0F, CSng(read.Single(Function(r) r.Key.PropertyIdentifier = Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue).Value))
                ' The status flags value, read as an enumerable, must have no entries.
                Assert.Empty(CType(read.Single(Function(r) r.Key.PropertyIdentifier = Braretix.Network.Data.Bacnet.PropertyIdentifier.StatusFlags).Value, IEnumerable))

                Assert.True(app.ExportProjectToFile(file, False)) ' File > Export
                ' The project is closed before the import, so the checks below see only what came
                ' from the file.
                app.CloseProject(False)
                ' A dialog the import opens (the controller's own data offered back) is answered No, and named.
                Dim dialogs As New List(Of String)
                ' Tick only fires while a message loop runs. A modal dialog opened during the
                ' import pumps messages, so every 2 seconds any modal form is recorded by its
                ' title and closed.
                Using guard As New System.Windows.Forms.Timer() With {.Interval = 2000}
                    AddHandler guard.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f)
                                                                                                                          dialogs.Add(f.Text)
                                                                                                                          f.Close()
                                                                                                                      End Sub)
                    guard.Start()
                    Assert.True(app.ImportProjectFromFile(file, False)) ' File > Import
                End Using
                ' An empty list means the import opened no modal dialog at all; otherwise the
                ' assertion shows each dialog's title.
                Assert.Empty(dialogs)
                Dim resources = app.ProjectManager.Project.ResourceManager
                Dim value = resources.GetResources(GetType(IP2BacnetAnalogValueResource), True).Cast(Of IP2BacnetAnalogValueResource)().Single()
                Assert.Equal("Supply Temperature", value.Name)
                Assert.Equal("Supply air", value.Description)
                Assert.Equal(21.0F, value.DefaultValue.Value)
                Assert.Equal(2, resources.GetResources(GetType(IP2EnOceanDeviceResource), True).Cast(Of IP2EnOceanDeviceResource)().Single().RepeatTime.Value)
                For Each resourceType In {GetType(IP2MBusDeviceResource), GetType(IP2ByteLightGroupResource), GetType(IP2SmartSenseModuleResource)}
                    ' The type name is the assertion message, so a failure says which family was
                    ' lost.
                    Assert.True(resources.GetResources(resourceType, True).Count = 1, resourceType.Name & " is not in the reopened project")
                Next
                ' Build Schedule... opens the Scheduler's window enabled once loaded; a default value saved there reaches the schedule resource.
                Dim schedule = resources.GetResources(GetType(IP2BacnetScheduleResource), True).Cast(Of IP2BacnetScheduleResource)().Single()
                Dim before = schedule.XmlConfiguration.Value
                Dim schedulerEnabled As Boolean = False
                Dim loadedTicks As Integer = 0
                Using editor As New System.Windows.Forms.Timer() With {.Interval = 500}
                    AddHandler editor.Tick, Sub()
                                                ' Ticks before the window is visible or while the
                                                ' loading dialog is open return at once.
                                                Dim window = Application.OpenForms.OfType(Of Braretix.Scheduler.Main)().FirstOrDefault(Function(f) f.Visible)
                                                If window Is Nothing OrElse Application.OpenForms.OfType(Of Braretix.Scheduler.LoadingData)().Any() Then Return
                                                Dim platform = CType(window.Controls.Find("MainControl1", True).Single(), Braretix.Scheduler.MainControl).Scheduler.PlatForm
                                                ' Loaded, and one tick later: the loading dialog's loop, inside the window's Shown, has ended.
                                                If platform?.DataManager?.SelectedDataObject Is Nothing Then Return
                                                ' With ticks 500 ms apart, two ticks with a selected
                                                ' object mean the edit starts at least one interval
                                                ' after loading finished.
                                                loadedTicks += 1
                                                If loadedTicks < 2 Then Return
                                                ' Stopped first, so no later tick runs the edit
                                                ' again while this one writes and closes the window.
                                                editor.Stop()
                                                schedulerEnabled = window.Enabled
                                                Dim edited = CType(platform.DataManager.SelectedDataObject, Braretix.Scheduler.Model.Data.Schedule)
                                                edited.DefaultValue = 5.0F
                                                ' The default value of 5 is written through the
                                                ' Scheduler's platform, which is what changes the
                                                ' schedule's XmlConfiguration.
                                                platform.WriteScheduleToDatabase(edited)
                                                window.Close()
                                            End Sub
                    editor.Start()
                    ' The Tick handler has to run before this call returns, because the timer is
                    ' disposed right after it.
                    CType(app.UIPlatform, IP2UIPlatform).BuildScheduleOrCalendar(schedule)
                End Using
                Assert.True(schedulerEnabled)
                Assert.NotEqual(before, schedule.XmlConfiguration.Value)
                app.ConnectToDevice(Nothing, False, False, False)
            End Using
        Finally
            ' The live lists are refilled rather than replaced, so Platform and UIPlatform keep
            ' holding the same list objects.
            For i = 0 To registries.Count - 1
                registries(i).Clear()
                registries(i).AddRange(registered(i))
            Next
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", Flags).SetValue(runtime, Nothing)
            ' server is still Nothing if the test failed before Connect returned.
            server?.CloseConnection()
            standIn.Kill()
            ' File.Delete does nothing if the export never created the file.
            IO.File.Delete(file)
        End Try
    End Sub

End Class
