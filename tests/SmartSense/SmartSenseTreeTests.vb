Imports System.Reflection
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

''' <summary>The BLE Room Devices section of GFX's resource tree (035, 036): its configurations on the device emulator.</summary>
Public Class SmartSenseTreeTests

    <Fact>
    Public Sub TwoSimpleConfigurationsAddedInTheTreeAreInTheImportedProject()
        Using files As New TempFolder(), session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}", "RALNEZO.Gpl.*SmartSense*.dll")
            InTree(session.App, Sub(tree)
                                    Dim configurations = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Single(Function(g) g.DisplayName = "Configurations")
                                    ' The group's menu offers its typed add, not Add and Add With Options of its own (abstract) type.
                                    Assert.Equal({True, False, False}, {"AddSimple", "Add", "AddWithOptions"}.Select(Function(key) configurations.Actions.GetActionByKey(key).IsActionValid(configurations)))
                                    configurations.Actions.GetActionByKey("AddSimple").InvokeAction(configurations) ' Add Simple Configuration, twice
                                    configurations.Actions.GetActionByKey("AddSimple").InvokeAction(configurations)
                                End Sub)
            Dim file = Path.Combine(files.Path, "ble.gfx")
            session.App.ProjectManager.Project.SaveToFile(file, True) ' File > Save > Save To File
            session.App.CloseProject(False)
            Assert.True(session.App.ImportProjectFromFile(file, False)) ' File > Import
            Assert.Equal({0, 1}, session.App.ProjectManager.Project.ResourceManager.GetResources(Of SmartSenseSimpleConfigurationResource)(True).Select(Function(c) c.Index).OrderBy(Function(i) i))
        End Using
    End Sub

    ''' <summary>The resource tree as the platform's ShowObjectTree builds it, short of showing its (modal) window, edited, then OK.</summary>
    Friend Shared Sub InTree(app As GplApplication, edit As Action(Of UIPlatforms.IP.IPResourceConfigurationManager))
        Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Using tree = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateResourceConfigurationManager", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.IP.IPResourceConfigurationManager)
            For Each extension In app.UIPlatform.GetPlatformExtensions().OfType(Of UIPlatforms.IP.IPUIPlatformExtension)().GroupBy(Function(e) e.GetType().FullName).Select(Function(g) g.First()) ' each once, as the program registers them (earlier sessions of the run registered them again)
                extension.CustomizeResourceTree(tree, app.ProjectManager)
            Next
            Dim displayer = CType(GetType(UIPlatforms.IP.IPUIPlatform).GetMethod("CreateObjectTreeDisplayer", Flags).Invoke(app.UIPlatform, Nothing), UIPlatforms.Common.CommonObjectTreeDisplayer)
            displayer.TreeManager = tree
            Dim treeDisplayer = GetType(UIPlatforms.UIPlatform).GetProperty("ResourcesTreeDisplayer")
            treeDisplayer.SetValue(app.UIPlatform, displayer) ' as while the tree's window is open
            edit(tree)
            tree.SaveChanges(True) ' OK
            treeDisplayer.SetValue(app.UIPlatform, Nothing)
            displayer.TreeManager = Nothing
        End Using
        Dim tasks = app.ProjectManager.Project.TaskManager
        Assert.True(EmulatorGfxSession.WaitFor(Function() tasks.Tasks.Count = 0 AndAlso Not tasks.IsProcessingTasks, 30)) ' what OK sends to the device
    End Sub

End Class
