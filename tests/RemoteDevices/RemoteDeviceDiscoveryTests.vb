Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

''' <summary>
''' 039's remote BACnet/IP device discovery against the device emulator (017, model Emulator), with the discovery manager the
''' resource tree's Discover Remote Objects... creates: the device emulated beside it is found and its objects are read.
''' </summary>
Public Class RemoteDeviceDiscoveryTests

    <Fact>
    Public Sub TheDeviceEmulatedBesideIsFoundWithItsObjects()
        Using session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}")
            ' Another device emulated on this host: the Default model, configured with an analog value.
            Dim values = Path.Combine(session.Home, ".config", "Braretix", "Emulator", "Default", "bacnet", "configuration", "analogValues")
            Directory.CreateDirectory(values)
            File.WriteAllText(Path.Combine(values, "av1.xml"), "<AnalogValue><Configuration><ObjectIdentifier>AnalogValue,1</ObjectIdentifier><ObjectName>Supply Temperature</ObjectName><Description>Supply air</Description></Configuration></AnalogValue>")
            Dim devicePlatform = session.App.DevicePlatform
            Dim manager = Platform.CreateSurrogateInstance(Of BacnetIPRemoteDeviceDiscoveryManager)(devicePlatform, CObj(devicePlatform.Device), CObj(session.App.MainForm))
            Dim found As New List(Of BacnetIPRemoteDeviceInfo), finished = False, read = False
            AddHandler manager.DiscoveryProcessDeviceDiscovered, Sub(sender, e) found.Add(e.DeviceInfo)
            AddHandler manager.DiscoveryProcessFinished, Sub(sender, e) finished = True
            AddHandler manager.DevicesObjectsBatchReadFinished, Sub(sender, e) read = True
            Dim tree As New BacnetIPDisplayableRemoteDeviceTreeManager(session.App, manager)

            manager.StartDevicesDiscovery()
            Assert.True(EmulatorGfxSession.WaitFor(Function() finished, 30))
            ' Discovered again while the device's row is selected in the devices grid shown: the tree is cleared and the
            ' grid disposed (as the form's next display disposes it), and the device is listed again.
            Dim grid = tree.DisplayableObjects(0).GetDisplayControl().Controls.OfType(Of System.Windows.Forms.DataGridView)().Single()
            grid.Rows(0).Selected = True
            finished = False
            tree.StartDiscovery()
            grid.Parent.Dispose()
            Assert.True(EmulatorGfxSession.WaitFor(Function() finished, 30))
            Assert.Equal("Default", tree.DisplayableObjects(0).DisplayableObjects.Single().DisplayName)
            Dim device = found.Last()
            Assert.Equal("Default", device.Name.Value)
            Assert.Equal("127.0.0.1:47808", device.Address.Value)
            manager.ReadDevicesObjects({device}.ToList(), True)
            Assert.True(EmulatorGfxSession.WaitFor(Function() read, 30))
            Dim value = device.BacnetObjects.Value.Single(Function(o) o.ObjectType.Value = ObjectType.AnalogValue)
            Assert.Equal("Supply Temperature", value.ObjectName.Value)
            Assert.Same(device, value.NearestOwner(Of BacnetIPRemoteDeviceInfo)()) ' the tree adds the remote device of the object's owner

            ' Added as the tree's Add adds them (a remote device and the object's network value, related), saved and opened again.
            Dim resources = session.App.ProjectManager.Project.ResourceManager
            Dim remoteDevice = CType(resources.CreateNextResource(GetType(BacnetIPRemoteDeviceResource), Nothing), BacnetIPRemoteDeviceResource)
            remoteDevice.DeviceInstance.Value = device.InstanceNumber.Value
            Dim point = CType(resources.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing), BacnetIPNetworkValueResource)
            point.Operation.Value = BacnetIPNetworkValueOperation.Read
            point.Target.Value.ObjectType.Value = value.ObjectType.Value
            resources.AddRelation(remoteDevice, point, Braretix.Gpl.Model.Configuration.ResourceRelationshipType.Association)
            Dim saved = Path.Combine(session.Home, "remote.gfx")
            Assert.True(session.App.ExportProjectToFile(saved, False))
            Assert.True(session.App.ImportProjectFromFile(saved, False))
            Dim reopened = BacnetIPRemoteDeviceResourceHelper.GetRemoteDevice(session.App.ProjectManager.Project.ResourceManager, 1)
            Assert.Equal(ObjectType.AnalogValue, reopened.GetRemoteObjects().Single().Target.Value.ObjectType.Value)
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
