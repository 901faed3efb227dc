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
Imports Braretix.Gpl.UI.UIPlatforms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI.UIPlatforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree

''' <summary>The IP2 plug-ins (006, 026, 031, 037, 023) loaded as GFX (038) loads them, in an IP2 project of its main window.</summary>
Public Class PlugInsMainIP2Tests

    <Fact>
    Public Sub TheIP2PlugInsResourceGroupsAddTheirResourcesAndSmartSenseJoinsTheToolbox()
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Dim registries = {GetType(Platform), GetType(UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        Dim added As New List(Of Type)
        Try
            ' Other tests register these plug-ins too: here only the extension manager's loading registers them for IP2.
            registries(0).RemoveAll(Function(e) e.Item1 Is GetType(IP2Platform))
            registries(1).RemoveAll(Function(e) e.Item1 Is GetType(IP2UIPlatform))
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", Flags).GetValue(main), GplApplication)
                ' GFX reads Extensions\*.dll beside its exe; the tests' folder holds the same plug-in builds.
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "*.IP2.dll")
                IP2DeviceTemplateManager.Instance.ReloadTemplates() ' another test may have read them before the plug-ins came
                ' ConnectToDevice alone gives GFX a platform, after a model-type selector that offers nothing to a Default-model
                ' controller (the templates hold that model only): the offline IP2 controller's platform is put in as it puts it.
                ' Under Mono the IP debugger section reads 0 seconds when no config sets it (the IP2 debugger's timer refuses 0).
                Braretix.Shared.Configuration.ConfigurationTools.GetSection(Of Braretix.Gpl.Model.Debug.IP.IPDebuggerConfigurationSection)().DebuggerTimeInterval = 1
                GetType(GplApplication).GetField("m_DevicePlatform", Flags).SetValue(app, New IP2Platform(New DynamicDevice(), main))
                app.CreateNewProject(False)
                GetType(GplApplication).GetField("m_UIPlatform", Flags).SetValue(app, UIPlatformManager.GetUIPlatform(GetType(IP2Platform), app))
                app.Toolbox.RefreshToolbox()
                app.UIPlatform.Initialize()
                ' The tree makes an inactive network policy in a project without one, which the policy's resource mode refuses.
                app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(Braretix.Gpl.Model.Configuration.IP2.IP2BacnetNetworkPolicyResource))

                ' The resource tree is built as the platform's ShowObjectTree builds it (its window cannot open under Mono: the
                ' tree's icon is a PNG icon, which Mono's Icon does not read); each plug-in group's own Add action is run.
                Using tree = CType(GetType(IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), IPResourceConfigurationManager)
                    Console.WriteLine("DBG req " & app.DevicePlatform.SupportsRequirement("Template:SmartSenseModule") & " " & String.Join(",", CType(app.DevicePlatform, Braretix.Gpl.Model.Platforms.IP.IPPlatform).DeviceTemplate.Components.Cast(Of Object)().Select(Function(c) CType(c, Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplateComponent).Name)))
                    Console.WriteLine("DBG sscr " & (Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseCommonResource.GetSmartSenseCommonResource(app.ProjectManager.Project.ResourceManager) IsNot Nothing))
                    For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of IPUIPlatformExtension)()
                        Console.WriteLine("DBG ext " & extension.GetType().FullName)
                        extension.CustomizeResourceTree(tree, app.ProjectManager)
                    Next
                    For Each group In Flatten(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Where(Function(g) Not {"RALNEZO.Gpl.Model", "RALNEZO.Gpl.Model.IP", "RALNEZO.Gpl.Model.IP2"}.Contains(g.ResourceType.Assembly.GetName().Name)).ToList()
                        Console.WriteLine("DBG " & group.DisplayName & " " & group.ResourceType.FullName & " add=" & (group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName) IsNot Nothing) & " mode=" & app.DevicePlatform.GetResourceMode(group.ResourceType).ToString())
                        If group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName) Is Nothing Then Continue For
                        group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName).InvokeAction(group)
                    Next
                End Using

                For Each resourceType In {GetType(IP2EnOceanDeviceResource), GetType(IP2MBusDeviceResource), GetType(IP2ByteLightGroupResource), GetType(IP2SmartSenseModuleResource), GetType(IP2SmartSenseSimpleConfigurationResource)}
                    Assert.True(app.ProjectManager.Project.ResourceManager.GetResources(resourceType, True).Count = 1, resourceType.Name & " was not added")
                Next
                Dim toolbox = app.Toolbox.Controls.Find("UltraExplorerBar1", True).OfType(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar)().Single()
                Assert.Contains(toolbox.Groups.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup)().SelectMany(Function(g) g.Items.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem)()),
                                Function(item) CType(item.Tag, Braretix.Gpl.Model.Toolboxes.ToolboxElement).Type Is GetType(Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense.IP2SmartSenseModule))
            End Using
        Finally
            registries(0).Clear()
            registries(0).AddRange(registered(0))
            registries(1).Clear()
            registries(1).AddRange(registered(1))
        End Try
    End Sub

    Private Shared Function Flatten(objects As IEnumerable(Of IDisplayableObject)) As IEnumerable(Of IDisplayableObject)
        Return objects.SelectMany(Function(o) {o}.Concat(Flatten(o.DisplayableObjects)))
    End Function

End Class
