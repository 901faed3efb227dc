Imports System.Reflection
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

''' <summary>The BLE Room Devices section of GFX's resource tree (035, 036): its configurations on the device emulator, a device deleted on the IP2 stand-in.</summary>
Public Class SmartSenseTreeTests

    <Fact>
    Public Sub TwoSimpleConfigurationsAddedInTheTreeAreInTheImportedProject()
        Using files As New TempFolder(), session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}", "RALNEZO.Gpl.*SmartSense*.dll")
            InTree(session.App, Sub(tree)
                                    Dim configurations = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Single(Function(g) g.DisplayName = "Configurations")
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

    <Fact>
    Public Sub ConfigurationsAddAndAddWithOptionsDoNotThrow()
        Using session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}", "RALNEZO.Gpl.*SmartSense*.dll")
            InTree(session.App, Sub(tree)
                                    Dim configurations = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResourceGroup)().Single(Function(g) g.DisplayName = "Configurations")
                                    For Each action In {"Add", "AddWithOptions"}.Select(Function(key) configurations.Actions.GetActionByKey(key))
                                        If action.IsActionValid(configurations) Then action.InvokeAction(configurations) ' as the tree's menu offers it
                                    Next
                                End Sub)
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ADeletedBleRoomDeviceLeavesNoInputAndIP2BuildsAndSends()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files, "*.IP2.dll")
            Dim project = session.App.ProjectManager.Project
            Dim value As New IP2.IP2BacnetAnalogValue()
            Dim roomDevice = BleRoomDeviceConfigurationTests.DropRoomDevice(session, New IP2SmartSenseModule(), value)
            Dim device = CType(CType(roomDevice, ILimitedResource).IndexProperty.Resource, SmartSenseModuleResource)
            Dim inputs = device.GetInputResources()
            Assert.True(session.App.CompileProject(True, True, True)) ' Build And Send
            value.Remove()
            roomDevice.Remove() ' its block deleted first
            InTree(session.App, Sub(tree)
                                    Dim node = AllObjects(tree.DisplayableObjects).OfType(Of DisplayableResource)().Single(Function(d) d.Resource Is device)
                                    CType(node, Braretix.Network.Win.ObjectTree.IRemovableObject).Remove(True) ' Devices > BRD1 > Delete, OK to its question
                                End Sub)
            Assert.DoesNotContain(project.ResourceManager.UsedResources, Function(r) inputs.Contains(TryCast(r, SmartSenseObjectResource)))
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))
            Assert.Empty(session.Dialogs)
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
