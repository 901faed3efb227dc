Imports System.Reflection
Imports System.Text
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>
''' GFX (038) connects to the BCP stand-in (stubs/BcpServer) as its "BACnet AX" server type (019) does, lists the stand-in's
''' devices in its network explorer, and a BCP controller gets its BACnet platform (032), which sees it online;
''' a project of an older model version, opened and given that platform, loses its unused default timers (021's handler).
''' </summary>
Public Class BacnetAXConnectionTests

    <Fact>
    Public Sub GfxConnectsListsTheDevicesAndGetsTheControllersBacnetPlatform()
        WithController1(
            Sub(devices, platform)
                Assert.Equal({"AHU1", "Controller1", "Gateway"}, devices.Select(Function(d) d.Name).OrderBy(Function(n) n))
                Assert.True(Assert.IsType(Of BacnetPlatform)(platform).IsDeviceCurrentlyOnline())
            End Sub)
    End Sub

    <Fact>
    Public Sub UnusedDefaultTimersOfAnOlderProjectAreRemovedWhenItGetsItsBacnetPlatform()
        WithController1(
            Sub(devices, platform)
                Dim original As New Project()
                original.SetDevicePlatform(platform)
                Dim first = platform.GetResourceMinimumIndex(GetType(BacnetTimerResource))
                Dim timers = platform.GetMaximumNumberOfResource(GetType(BacnetTimerResource))
                For index = first To first + timers - 1
                    original.ResourceManager.CreateNextResource(GetType(BacnetTimerResource), Nothing, String.Empty, False, 0, index)
                Next
                Assert.Equal(timers, original.ResourceManager.GetResources(GetType(BacnetTimerResource), True).Count)
                Using saved As New MemoryStream()
                    ProjectStreamManager.Instance.SaveProject(saved, original, Compatibility.SerializationFormat.Xml, False)
                    Dim xml = Encoding.UTF8.GetString(saved.ToArray())
                    Dim older As New MemoryStream(Encoding.UTF8.GetBytes(xml.Replace(">" & Project.CurrentModelVersion & "</ModelVersion>", ">1</ModelVersion>")))
                    Dim opened = ProjectStreamManager.Instance.OpenProject(older, Compatibility.SerializationFormat.Xml)
                    Assert.Equal(1, opened.ModelVersion)
                    opened.SetDevicePlatform(platform)

                    Assert.Empty(opened.ResourceManager.GetResources(GetType(BacnetTimerResource), True))
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' GFX started as its start does, connected to the stand-in as through the server connection dialog; the action
    ''' gets the devices listed and Controller1's platform.
    ''' </summary>
    Private Shared Sub WithController1(action As Action(Of IEnumerable(Of IDevice), Platform))
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Dim runtime = GplApplicationRuntimeManager.Instance
        Dim server As IObjectServer = Nothing
        Dim starterTypes = CType(GetType(PluginStartupManager).GetField("m_StarterTypes", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of Type))
        Dim startersBefore = starterTypes.ToList()
        starterTypes.Clear() ' GFX's own plug-in starters only, as GFX's start registers them
        Dim connected = GetType(ApplicationRuntimeManager).GetField("ObjectServerConnectedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim windows = connected.GetValue(runtime)
        connected.SetValue(runtime, Nothing) ' no GFX main window listens in this test
        Try
            GetType(GplApplicationRuntimeManager).GetMethod("OnStartingApplication", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(runtime, Nothing)
            ' As the server connection dialog does: the handler filled in by the user, then Connect.
            Using handler As New BacnetAXConnectionHandler(), explorer As New NetworkExplorer()
                CType(handler, IDirectConnectionHandler).Initialize()
                For Each entry In {({"txtAddress", "127.0.0.1"}), ({"txtPort", port.ToString()}), ({"txtUsername", "admin"}), ({"txtPassword", "admin"})}
                    handler.Controls.Find(entry(0), True).Single().Text = entry(1)
                Next
                server = handler.Connect(runtime)
                explorer.RootObject = server
                explorer.LoadTreeView()
                Dim devices = explorer.GetAllEntitiesOfType(Of IDevice)(server)
                action(devices, PlatformManager.GetDevicePlatform(devices.Single(Function(d) d.Name = "Controller1"), Nothing))
            End Using
        Finally
            ' Left as before the test: the registered plug-in starters, no plug-in starter connected, no connection.
            starterTypes.Clear()
            starterTypes.AddRange(startersBefore)
            connected.SetValue(runtime, windows)
            GetType(ApplicationRuntimeManager).GetField("m_PluginStarter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(runtime, Nothing)
            server?.CloseConnection()
            standIn.Kill()
        End Try
    End Sub

End Class
