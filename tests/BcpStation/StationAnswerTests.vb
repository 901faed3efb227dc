Imports System.Net
Imports System.Xml.Linq
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Plugin
Imports Braretix.Scheduler.Model.Data.Bacnet

''' <summary>
''' What the BCP stand-in (stubs/BcpServer) answers from its station file, through the programs' own code: the Scheduler's
''' connection refuses a disabled user, its data manager sends to Controller1 (no product-revision private service) and a
''' guest's write comes back as the device's BACnet error; GFX's BACnet platform sees a device the station marks offline
''' as not online.
''' </summary>
Public Class StationAnswerTests

    <Fact>
    Public Sub SchedulerConnectionRefusesADisabledUser()
        WithStandIn(Nothing,
            Sub(port)
                Dim settings As New Dictionary(Of String, String) From {
                    {"serverendpoint", "localhost:" & port}, {"autoloadnetworktree", "True"},
                    {"username", "former"}, {"password", "former"}, {"directconnection", "True"}}
                Assert.ThrowsAny(Of Exception)(Sub() ObjectServerCreator.CreateAndOpenBacnetObjectServer(settings))
            End Sub)
    End Sub

    <Fact>
    Public Sub SchedulerSendsToTheControllerAndAGuestsWriteIsRefused()
        WithStandIn(Nothing,
            Sub(port)
                Dim offset = 100
                Using admin = Open(port, "admin"), guest = Open(port, "guest")
                    Dim manager = DataManagerOf(admin)
                    manager.WriteBinaryArrayToDevice(New Byte() {1, 2, 3}, offset)
                    Assert.Equal(New Byte() {1, 2, 3}, manager.ReadBinaryArrayFromDevice(offset, 3))

                    Dim refused = Assert.Throws(Of FieldBusTransactionException)(Sub() DataManagerOf(guest).WriteBinaryArrayToDevice(New Byte() {4}, offset))
                    Assert.Equal(ErrorCode.WriteAccessDenied, refused.ErrorCode)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub DeviceTheStationMarksOfflineIsNotOnlineForGfx()
        WithStandIn(Sub(station) station.Descendants("Dev").Single(Function(d) d.@n = "Controller1").SetAttributeValue("online", "false"),
            Sub(port)
                Using server = Open(port, "admin")
                    Dim platform As New BacnetPlatform(Controller1(server), Nothing)
                    Assert.False(platform.IsDeviceCurrentlyOnline())
                End Using
            End Sub)
    End Sub

    Private Shared Function Open(port As Integer, user As String) As BacnetObjectServer
        Dim server As New BacnetObjectServer() With {.AutoLoadNetworkTree = True}
        server.Open(New IPEndPoint(IPAddress.Loopback, port), user, user)
        Return server
    End Function

    Private Shared Function Controller1(server As BacnetObjectServer) As BacnetDevice
        Return DirectCast(server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), BacnetDevice)
    End Function

    ''' <summary>The Scheduler's data manager on Controller1, sized by its device template as the Scheduler's platform does.</summary>
    Private Shared Function DataManagerOf(server As BacnetObjectServer) As BacnetDataManager
        Return New BacnetDataManager(Controller1(server), String.Empty) With {
            .SchedulerDimension = New BacnetSchedulerDimension(BacnetDeviceTemplateManager.Instance.GetTemplateForModelType("Controller"))}
    End Function

    ''' <summary>The stand-in serving its sample station, changed by editStation when given, on a free port.</summary>
    Private Shared Sub WithStandIn(editStation As Action(Of XDocument), action As Action(Of Integer))
        Dim port As Integer
        Dim folder = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug"))
        Using temp As New TempFolder()
            Dim stationFile = Path.Combine(folder, "BcpStandIn.xml")
            If editStation IsNot Nothing Then
                Dim station = XDocument.Load(stationFile)
                editStation(station)
                stationFile = Path.Combine(temp.Path, "station.xml")
                station.Save(stationFile)
            End If
            Dim standIn = StartBcpStandIn(port, stationFile)
            Try
                action(port)
            Finally
                standIn.Kill()
            End Try
        End Using
    End Sub

End Class
