' Runs an M-Bus device import from start to finish. It starts the IP2Rest.exe process on a free
' port and stores one device in it over its REST API. It then opens the GFX main window, connects
' through the REST connection handler, and runs the resource tree's Add and Import From Device
' actions. The test changes process-wide state through reflection: the platform registries, the
' plugin starter list and the connected event. It copies each one before changing it, and the
' Finally block puts them back, closes the server connection and kills the process. A WinForms
' timer, started before the import action, plays the user while the selection form is open.
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>
''' GFX's IP2 resource tree connected over REST to the IP2 controller stand-in that holds an M-Bus device: the group's
''' Import From Device... lists it, and the device added from the selection form lands in the project with its settings.
''' </summary>
Public Class IP2ImportTests

    <Fact>
    Public Sub AnMBusDeviceImportedFromTheControllerLandsInTheProject()
        ' Every field reached below is non-public, and the registries and the starter list are
        ' Shared, so their values are read with GetValue(Nothing).
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        ' These are the live Shared lists, not copies. Index 0 is the Platform registry and index
        ' 1 is the UIPlatform registry; the RemoveAll calls and the restore loop depend on that
        ' order.
        Dim registries = {GetType(Platform), GetType(UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        ' Keeps a copy of each list's contents so the Finally block can rebuild it exactly.
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        Dim port As Integer = FreePort()
        ' The path goes up three levels from the folder beside the test program to reach
        ' stubs/IP2Rest. It is quoted so that spaces in it survive. Standard output is redirected
        ' so the next line can read from it.
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "IP2Rest", "bin", "Debug", "IP2Rest.exe")) & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Waits for the process's first line of output before any request is sent to it.
        standIn.StandardOutput.ReadLine()
        Dim runtime = GplApplicationRuntimeManager.Instance
        ' server stays Nothing until Connect returns, so the ?. in the Finally block skips closing
        ' it if the test fails before then.
        Dim server As Braretix.Network.Data.IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", Flags).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", Flags)
        ' Keeps the event's current handler delegate so it can be put back after the field is
        ' cleared.
        Dim windows = connected.GetValue(runtime)
        Try
            ' The M-Bus device the controller holds, as a GFX project wrote it there.
            Using client As New WebClient() With {.Credentials = New NetworkCredential("admin", "admin")}
                ' WebClient sends its Credentials only after a 401 challenge, so this header sends
                ' Basic authentication with the first request.
                client.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("admin:admin"))
                ' The device key "Heat meter" is URL-encoded in the path. The primary address 5
                ' and the description "Boiler room" are what the final asserts expect on the
                ' imported resource.
                client.UploadString("http://127.0.0.1:" & port & "/api/rest/v2/services/gfx/mbus-device/Heat%20meter", "PUT",
                                    "{""key"":""Heat meter"",""baudrate"":2400,""addressing-mode"":""Primary"",""primary-address"":5,""polling-period"":300,""points"":{},""description"":""Boiler room""}")
            End Using
            ' Removes the IP2 model and UI platform entries before the extension assemblies are
            ' loaded from the folder.
            registries(0).RemoveAll(Function(e) e.Item1 Is GetType(IP2Platform))
            registries(1).RemoveAll(Function(e) e.Item1 Is GetType(IP2UIPlatform))
            starterTypes.Clear()
            ' Setting the backing field to Nothing drops every handler, so the connection below
            ' raises none of the handlers that were there before the test.
            connected.SetValue(runtime, Nothing)
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", Flags).Invoke(runtime, Nothing)
            Using handler As New RestConnectionHandler(), main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "*.IP2.dll")
                IP2DeviceTemplateManager.Instance.ReloadTemplates()
                CType(handler, IDirectConnectionHandler).Initialize()
                ' Each pair is a control name and its text. Find searches child controls
                ' recursively, and Single fails if the name is missing or appears more than once.
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                ' Connecting to the controller must switch the application's UI platform to
                ' IP2UIPlatform.
                Assert.IsType(Of IP2UIPlatform)(app.UIPlatform)

                ' The resource tree as the platform's ShowObjectTree builds it, short of showing its (modal) window.
                Using tree = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.IP.IPResourceConfigurationManager)
                    For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of UIPlatforms.IP.IPUIPlatformExtension)()
                        extension.CustomizeResourceTree(tree, app.ProjectManager)
                    Next
                    Dim displayer = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateObjectTreeDisplayer", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.Common.CommonObjectTreeDisplayer)
                    displayer.TreeManager = tree
                    Dim treeDisplayer = GetType(UIPlatform).GetProperty("ResourcesTreeDisplayer")
                    treeDisplayer.SetValue(app.UIPlatform, displayer) ' as while the tree's window is open
                    ' Matches the group by the M-Bus resource type or by its base type. First
                    ' throws if the tree holds neither.
                    Dim group = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().First(Function(g) g.ResourceType Is GetType(IP2MBusDeviceResource) OrElse g.ResourceType Is GetType(IP2MBusDeviceResource).BaseType)
                    ' The project already holds a device of its own, which the import keeps.
                    group.Actions.GetActionByKey("Add").InvokeAction(group)
                    ' Single checks that Add created exactly one device. Renaming it to "Water
                    ' meter" keeps it apart from the imported one in the final order check.
                    Dim own = app.ProjectManager.Project.ResourceManager.GetResources(GetType(IP2MBusDeviceResource), True).Cast(Of IP2MBusDeviceResource)().Single()
                    own.Name = "Water meter"
                    ' The user selects the listed device, clicks Add, and closes the form once it is imported.
                    Dim listed As New List(Of String)
                    ' The timer ticks on the UI thread, so it runs inside the message loop of the
                    ' open selection form.
                    Using user As New Timer() With {.Interval = 500}
                        AddHandler user.Tick, Sub()
                                                  Dim form = Application.OpenForms.OfType(Of ImportSelectionForm)().FirstOrDefault(Function(f) f.Visible)
                                                  If form Is Nothing Then Return
                                                  If listed.Count = 0 Then
                                                      listed.AddRange(form.Objects.Cast(Of Braretix.Gpl.Model.Configuration.Import.IResourceImportInfo)().Select(Function(i) i.Name & "/" & i.Description))
                                                      form.SetTreeSelectedObjects(form.Objects)
                                                      CType(form.Controls.Find("btnAdd", True).Single(), Button).PerformClick()
                                                  ElseIf app.ProjectManager.Project.ResourceManager.GetResources(GetType(IP2MBusDeviceResource), True).Cast(Of IP2MBusDeviceResource)().Any(Function(d) d.Name = "Heat meter") AndAlso form.ImportWorker.State <> Braretix.Shared.Workers.WorkerState.Working Then
                                                      ' Stopped before Close so that no later tick acts on
                                                      ' a closing form.
                                                      user.Stop()
                                                      form.Close()
                                                  End If
                                              End Sub
                        user.Start()
                        group.Actions.GetActionByKey("ImportFromDevice").InvokeAction(group)
                    End Using
                    ' Undoes the setup that stood in for an open tree window before the tree is
                    ' disposed.
                    treeDisplayer.SetValue(app.UIPlatform, Nothing)
                    displayer.TreeManager = Nothing
                    Assert.Equal({"Heat meter/Boiler room"}, listed)
                End Using
                Dim devices = app.ProjectManager.Project.ResourceManager.GetResources(GetType(IP2MBusDeviceResource), True).Cast(Of IP2MBusDeviceResource)().ToList()
                ' The project's own device comes first and the imported device is appended after
                ' it.
                Assert.Equal({"Water meter", "Heat meter"}, devices.Select(Function(d) d.Name))
                Dim imported = devices(1)
                Assert.Equal("Heat meter", imported.Name)
                Assert.Equal("Boiler room", imported.Description)
                Assert.Equal(5, CInt(imported.PrimaryAddress.Value))
                app.ConnectToDevice(Nothing, False, False, False)
            End Using
        Finally
            For i = 0 To registries.Count - 1
                registries(i).Clear()
                registries(i).AddRange(registered(i))
            Next
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", Flags).SetValue(runtime, Nothing)
            server?.CloseConnection()
            ' Kills the process even when an assert above has failed.
            standIn.Kill()
        End Try
    End Sub

End Class
