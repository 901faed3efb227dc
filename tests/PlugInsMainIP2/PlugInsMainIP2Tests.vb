Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Plugin

''' <summary>
''' The IP2 plug-ins (006, 026, 031, 037, 023) loaded as GFX (038) loads them, in the IP2 project of its main window connected over
''' REST to the IP2 controller stand-in (stubs/IP2Rest).
''' </summary>
Public Class PlugInsMainIP2Tests

    <Fact>
    Public Sub TheIP2PlugInsResourceGroupsAddTheirResourcesAndSmartSenseJoinsTheToolbox()
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Dim registries = {GetType(Platform), GetType(UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        Dim port As Integer = FreePort()
        Dim standIn = Process.Start(New ProcessStartInfo("mono", """" & Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "IP2Rest", "bin", "Debug", "IP2Rest.exe")) & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        standIn.StandardOutput.ReadLine()
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", Flags).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", Flags)
        Dim windows = connected.GetValue(runtime)
        Try
            ' Other tests register these plug-ins too: here only the extension manager's loading registers them for IP2.
            registries(0).RemoveAll(Function(e) e.Item1 Is GetType(IP2Platform))
            registries(1).RemoveAll(Function(e) e.Item1 Is GetType(IP2UIPlatform))
            ' GFX reads its Config folder beside its exe: another test may have given this test domain a program elsewhere, and
            ' the general enumerations read there before are read again.
            Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
            GetType(Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager).GetField("_Instance", Flags).SetValue(Nothing, Nothing)
            starterTypes.Clear()
            connected.SetValue(runtime, Nothing) ' only the window below hears of the connection
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", Flags).Invoke(runtime, Nothing)
            Using handler As New RestConnectionHandler(), main As New Forms.Main(), guard As New Timer() With {.Interval = 2000}
                ' A dialog the connection should not open (model type selector, device not recognized) is closed.
                AddHandler guard.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList().ForEach(Sub(f) f.Close())
                guard.Start()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                ' GFX reads Extensions\*.dll beside its exe; the tests' folder holds the same plug-in builds.
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "*.IP2.dll")
                IP2DeviceTemplateManager.Instance.ReloadTemplates() ' another test may have read them before the plug-ins came
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime) ' the window connects to the controller and opens its project
                Assert.IsType(Of IP2Platform)(app.DevicePlatform)
                Assert.IsType(Of IP2UIPlatform)(app.UIPlatform)

                ' The resource tree as the platform's ShowObjectTree builds it, short of showing its (modal) window; each plug-in group's own
                ' add action is run.
                Using tree = CType(GetType(IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), IPResourceConfigurationManager),
                      displayer = CType(GetType(IPUIPlatform).GetMethod("CreateObjectTreeDisplayer", Flags).Invoke(app.UIPlatform, Nothing), CommonObjectTreeDisplayer)
                    For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
                        extension.CustomizeResourceTree(tree, app.ProjectManager)
                    Next
                    displayer.TreeManager = tree
                    Dim treeDisplayer = GetType(UIPlatform).GetProperty("ResourcesTreeDisplayer")
                    treeDisplayer.SetValue(app.UIPlatform, displayer) ' as while the tree's window is open
                    For Each group In Flatten(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Where(Function(g) Not {"RALNEZO.Gpl.Model", "RALNEZO.Gpl.Model.IP", "RALNEZO.Gpl.Model.IP2"}.Contains(g.ResourceType.Assembly.GetName().Name)).ToList()
                        ' 036's own action adds the SmartSense configurations.
                        Dim add = If(group.Actions.GetActionByKey("AddSimple"), group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName))
                        Assert.True(add.IsActionValid(group), group.DisplayName)
                        add.InvokeAction(group)
                    Next
                    treeDisplayer.SetValue(app.UIPlatform, Nothing)
                    displayer.TreeManager = Nothing ' the tree is disposed once, with its Using
                End Using

                For Each resourceType In {GetType(IP2EnOceanDeviceResource), GetType(IP2MBusDeviceResource), GetType(IP2ByteLightGroupResource), GetType(IP2SmartSenseModuleResource)}
                    Assert.True(app.ProjectManager.Project.ResourceManager.GetResources(resourceType, True).Count = 1, resourceType.Name & " was not added")
                Next
                Assert.Equal(2, app.ProjectManager.Project.ResourceManager.GetResources(GetType(IP2SmartSenseSimpleConfigurationResource), True).Count) ' the new module's default one and the added one
                ' The toolbox pane shows the platform's default toolbox, less the blocks the platform does not support.
                Dim toolbox = CType(app.Toolbox.Controls.Find("UltraExplorerBar1", True).Single(), Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar)
                Assert.Contains(toolbox.Groups.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup)().SelectMany(Function(g) g.Items.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem)()),
                                Function(item) CType(item.Tag, Braretix.Gpl.Model.Toolboxes.ToolboxElement).Type Is GetType(Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense.IP2SmartSenseModule))
                app.ConnectToDevice(Nothing, False, False, False)
            End Using
        Finally
            registries(0).Clear()
            registries(0).AddRange(registered(0))
            registries(1).Clear()
            registries(1).AddRange(registered(1))
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", Flags).SetValue(runtime, Nothing)
            server?.CloseConnection()
            standIn.Kill()
        End Try
    End Sub

    Private Shared Function Flatten(objects As IEnumerable(Of IDisplayableObject)) As IEnumerable(Of IDisplayableObject)
        Return objects.SelectMany(Function(o) {o}.Concat(Flatten(o.DisplayableObjects)))
    End Function

End Class
