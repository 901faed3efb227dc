Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree

''' <summary>The IP plug-ins loaded from GFX's Extensions\ (038) joined to an offline IP project in the main window: resource tree and toolbox.</summary>
Public Class PlugInsMainIPTests

    Public Sub New()
        ' The SmartSense resources read GFX's general enumerations from the Config folder beside the program: another test may
        ' have given this test domain a program elsewhere, and the enumerations read there are read again.
        Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager.GeneralEnumerationBaseDirectory = Path.Combine(ProgramRun.Beside(""), "Config")
        GetType(Braretix.Gpl.Model.CustomEnumerations.GeneralEnumerationManager).GetField("_Instance", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub EachIPPlugInGroupAddsItsResourceAndTheSmartSenseBlockIsInTheToolbox()
        GetType(GplApplicationRuntimeManager).GetMethod("RegisterModelParts", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(GplApplicationRuntimeManager.Instance, Nothing)
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        Dim extensions = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "038_BraretixGplUI", "src", "bin", "Debug", "Extensions"))
        Dim plugIns = Directory.GetFiles(extensions, "*.dll").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
        Dim registries = {GetType(Braretix.Gpl.Model.Platforms.Platform), GetType(UIPlatforms.UIPlatform)}.Select(Function(t) CType(t.GetField("_RegisteredExtensionTypes", Flags).GetValue(Nothing), List(Of Tuple(Of Type, Type)))).ToList()
        Dim registered = registries.Select(Function(r) r.ToList()).ToList()
        ' Other tests register some of these plug-ins themselves: here only the extension manager's loading registers them.
        registries.ForEach(Sub(r) r.RemoveAll(Function(e) plugIns.Contains(e.Item2.Assembly.GetName().Name)))
        Try
            Using main As New Forms.Main()
                main.Show()
                Application.DoEvents()
                Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
                app.ApplicationExtensionManager.RegisterExtensionsFromFolder(extensions, "*.dll")
                IPDeviceTemplateManager.Instance.ReloadTemplates() ' another test may have read the templates before the plug-ins came
                app.CreateNewProject(False)
                ' A REST controller is its own object server; offline, it has no connection. Of no known model, it is given the IP Emulator model type in the selector.
                Dim device As New DynamicDevice()
                GetType(GplApplication).GetField("m_ObjectServer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, device)
                main.BeginInvoke(New MethodInvoker(
                    Sub()
                        Dim selector = Application.OpenForms.OfType(Of DeviceModelTypeSelector)().Single()
                        Dim models = CType(selector.Controls.Find("cboModels", True).Single(), ComboBox)
                        models.SelectedItem = IPDeviceTemplateManager.Instance.GetTemplateForModelType("Emulator")
                        CType(selector.Controls.Find("OK_Button", True).Single(), Button).PerformClick()
                    End Sub))
                app.ConnectToDevice(device, True, False, False)
                Assert.IsType(Of IPPlatform)(app.DevicePlatform)

                ' The resource tree window (modal) is driven from inside its own loop: each plug-in group's own Add action, then it is closed.
                Dim failure As Exception = Nothing
                Dim poll As New System.Windows.Forms.Timer() With {.Interval = 100}
                AddHandler poll.Tick,
                    Sub()
                        Dim tree = Application.OpenForms.OfType(Of ObjectTreeDisplayer)().FirstOrDefault(Function(f) f.Visible)
                        If tree Is Nothing Then Return
                        poll.Stop()
                        Try
                            Dim groups = AllObjects(tree.TreeManager.DisplayableObjects).OfType(Of DisplayableResourceGroup)().ToList()
                            For Each resourceType In {GetType(EnOcean.EnOceanDeviceResource), GetType(MBus.MBusDeviceResource), GetType(NLight.NLightChannelResource), GetType(ByteLight.ByteLightGroupResource), GetType(SmartSense.SmartSenseModuleResource)}
                                Dim group = groups.Single(Function(g) g.ResourceType Is resourceType)
                                group.Actions.GetActionByKey(DisplayableResourceGroup.AddActionName).InvokeAction(group)
                                Application.DoEvents()
                                Assert.Single(group.DisplayableObjects.OfType(Of DisplayableResource)())
                            Next
                            ' 036's own action on the SmartSense root adds a simple configuration (its editor icons ask the tree manager for services).
                            Dim smartSense = groups.Single(Function(g) g.Actions.GetActionByKey("AddSimple") IsNot Nothing)
                            smartSense.Actions.GetActionByKey("AddSimple").InvokeAction(smartSense)
                            Application.DoEvents()
                            Assert.Equal(2, app.ProjectManager.Project.ResourceManager.GetResources(GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.Default.SmartSenseSimpleConfigurationResource), True).Count) ' the new module's default one and the added one
                        Catch ex As Exception
                            failure = ex
                        Finally
                            tree.Close()
                        End Try
                    End Sub
                poll.Start()
                app.UIPlatform.ShowResourceConfiguration()
                poll.Dispose()
                Assert.Null(failure)

                Dim toolbox = CType(app.Toolbox.Controls.Find("UltraExplorerBar1", True).Single(), Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar)
                Assert.Contains(toolbox.Groups.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup)().SelectMany(Function(g) g.Items.Cast(Of Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem)()),
                                Function(item) CType(item.Tag, Braretix.Gpl.Model.Toolboxes.ToolboxElement).Type Is GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense.SmartSenseModule))
            End Using
        Finally
            For i = 0 To registries.Count - 1
                registries(i).Clear()
                registries(i).AddRange(registered(i))
            Next
        End Try
    End Sub

    ''' <summary>The SmartSense branch of the IP tree stands on the project's common SmartSense resource, set up from the plug-in's template and GFX's general enumerations.</summary>
    <Fact>
    Public Sub AnIPProjectSetsUpItsCommonSmartSenseResource()
        If Not Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(IPPlatform)).Contains(GetType(Braretix.Gpl.Model.Platforms.IP.SmartSense.SmartSensePlatformExtension)) Then
            DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.SmartSenseApplicationExtension(Nothing), IApplicationExtension).Register()
        End If
        IPDeviceTemplateManager.Instance.ReloadTemplates()
        Dim project As New Braretix.Gpl.Model.Project()
        project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))

        Dim common = SmartSense.SmartSenseCommonResource.GetSmartSenseCommonResource(project.ResourceManager)

        Assert.NotNull(common.ValueManager)
        Assert.NotNull(common.GroupDefinitionManager)
    End Sub

End Class
