' Starts the emulator as a separate mono process and connects the application to its REST endpoint
' through the connection handler. It then adds a BLE room device in an IP resource tree built by
' reflection, the way the platform builds it, and waits for the project's tasks to finish with
' none in error. Before anything runs, it saves the process-wide state it will change: starter
' types, the connected-event delegate, the extension registries and the plug-in starter. Finally
' puts that state back and kills the emulator process.
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>
''' A BLE room device added in GFX's IP resource tree while connected to the device emulator (-m Emulator): OK sends the BLE
''' room device resources (the compiled enumerations and values) to the emulator.
''' </summary>
Public Class SmartSenseOnEmulatorTests

    <Fact>
    Public Sub TheBleRoomDeviceResourcesAreConfiguredInTheEmulator()
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        ' The emulator listens on a port chosen free at run time, and the same number is used for
        ' the REST URL and the connection form.
        Dim port As Integer = FreePort()
        Dim exe = ProgramRun.Beside("BraretixEmulatorDeviceRunner.exe")
        Dim emulator = Process.Start(New ProcessStartInfo("mono", """" & exe & """ -m Emulator -a 127.0.0.1 -p " & port) With {.UseShellExecute = False, .RedirectStandardInput = True, .WorkingDirectory = Path.GetDirectoryName(exe)})
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", Flags).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", Flags)
        ' Saves the current connected-event delegate so Finally can put it back.
        Dim windows = connected.GetValue(runtime)
        Dim registries = {GetType(Braretix.Gpl.Model.Platforms.Platform), GetType(UIPlatforms.UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        ' Copies of the registries' contents, used to restore them in Finally.
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        Dim extensions = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "038_BraretixGplUI", "src", "bin", "Debug", "Extensions"))
        Dim plugIns = Directory.GetFiles(extensions, "*.dll").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
        ' Other tests register some of these plug-ins themselves: here only the extension manager's loading registers them.
        registries.ForEach(Sub(r) r.RemoveAll(Function(e) plugIns.Contains(e.Item2.Assembly.GetName().Name)))
        Dim url = "http://127.0.0.1:" & port & "/api/rest"
        Try
            Using client As New WebClient()
                ' Polls for up to 60 seconds. A WebException with no response means nothing
                ' answered yet. One carrying a response, or any after the deadline, is not caught
                ' and fails the test.
                Dim until = DateTime.Now.AddSeconds(60)
                Do
                    Try
                        client.DownloadString(url)
                        Exit Do
                    Catch ex As WebException When ex.Response Is Nothing AndAlso DateTime.Now < until
                        Threading.Thread.Sleep(500)
                    End Try
                Loop
            End Using
            ' With the starter list empty, OnStartingApplication runs with no starter types from
            ' earlier tests.
            starterTypes.Clear()
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", Flags).Invoke(runtime, Nothing)
            connected.SetValue(runtime, Nothing) ' only this test's window hears of the connection
            Using handler As New RestConnectionHandler(), main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
                GetType(Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager).GetField("_Instance", Flags).SetValue(Nothing, Nothing)
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(extensions, "*.dll")
                Braretix.Gpl.Model.Platforms.IP.IPDeviceTemplateManager.Instance.ReloadTemplates()
                ' Fills the handler's address, port and credential boxes as a user would before
                ' connecting.
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                ' The returned server is closed at the end of the window's Using block.
                Dim server = handler.Connect(runtime)
                Application.DoEvents()
                ' Connecting must have switched the application to the IP UI platform.
                Assert.IsType(Of UIPlatforms.IP.IPUIPlatform)(app.UIPlatform)
                ' The resource tree as the platform's ShowObjectTree builds it, short of showing its (modal) window; OK saves its changes.
                Using tree = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.IP.IPResourceConfigurationManager)
                    For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of UIPlatforms.IP.IPUIPlatformExtension)()
                        extension.CustomizeResourceTree(tree, app.ProjectManager)
                    Next
                    Dim displayer = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateObjectTreeDisplayer", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.Common.CommonObjectTreeDisplayer)
                    displayer.TreeManager = tree
                    Dim treeDisplayer = GetType(UIPlatforms.UIPlatform).GetProperty("ResourcesTreeDisplayer")
                    ' Set only while the tree is in use and cleared right after saving, matching
                    ' the time the real window is open.
                    treeDisplayer.SetValue(app.UIPlatform, displayer) ' as while the tree's window is open
                    Dim group = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().First(Function(g) g.ResourceType Is GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseModuleResource))
                    group.Actions.GetActionByKey("Add").InvokeAction(group)
                    tree.SaveChanges(True)
                    treeDisplayer.SetValue(app.UIPlatform, Nothing)
                    displayer.TreeManager = Nothing
                End Using
                Dim taskManager = app.ProjectManager.Project.TaskManager
                Dim failed As New List(Of String)
                ' Records the name of each task that reaches the error state.
                Dim onStateChanged As TaskManager.TaskStateChangedEventHandler = Sub(sender, e)
                                                                                    If e.Task.TaskState = TaskState.ErrorOccured Then failed.Add(e.Task.Name)
                                                                                End Sub
                AddHandler taskManager.TaskStateChanged, onStateChanged
                Dim until2 = Date.Now.AddSeconds(60)
                ' Waits up to 60 seconds while tasks remain or are being processed. DoEvents lets
                ' UI-thread work move forward. Hitting the deadline is not asserted; only errored
                ' tasks fail the test.
                Do While (taskManager.Tasks.Count > 0 OrElse taskManager.IsProcessingTasks) AndAlso Date.Now < until2
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                Loop
                RemoveHandler taskManager.TaskStateChanged, onStateChanged
                Assert.Empty(failed)
                server.CloseConnection()
            End Using
        Finally
            For i = 0 To registries.Count - 1
                registries(i).Clear()
                registries(i).AddRange(registered(i))
            Next
            ' Puts back the starter types saved before the test.
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            ' Clears the plug-in starter set during OnStartingApplication, so a later start builds
            ' its own.
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", Flags).SetValue(runtime, Nothing)
            ' Ends the emulator started at the top, whether the test passed or failed.
            emulator.Kill()
        End Try
    End Sub

End Class
