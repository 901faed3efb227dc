Imports System.Net
Imports System.Net.Sockets
Imports Braretix.Network.Data.Bacnet

''' <summary>
''' 008's BACnet services over BCP against the BCP stand-in (stubs/BcpServer) serving its sample station
''' (BcpStandIn.xml): the device AHU1 (instance 1001) with an analog input and a File object, the local device Gateway.
''' </summary>
Public Class BcpStandInTests
    Implements IDisposable

    Private ReadOnly m_StandIn As Process
    Private ReadOnly m_Server As New BacnetObjectServer()

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()

        Dim exe As String = Path.GetFullPath(Path.Combine(ProgramRun.Beside(""), "..", "..", "..", "stubs", "BcpServer", "bin", "Debug", "BcpServer.exe"))
        Dim info As New ProcessStartInfo("mono", """" & exe & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        m_StandIn = Process.Start(info)
        m_StandIn.StandardOutput.ReadLine() ' "BCP stand-in listening on ..."

        m_Server.AutoLoadNetworkTree = True
        Try
            m_Server.Open(New IPEndPoint(IPAddress.Loopback, port), "admin", "admin")
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private ReadOnly Property Ahu1 As BacnetDevice
        Get
            Return DirectCast(m_Server.Networks("BACnet").DeviceFolders("Floor 1").Devices("AHU1"), BacnetDevice)
        End Get
    End Property

    <Fact>
    Public Sub ReadPropertyMultipleAnswersEachPropertyWithItsValueOrItsError()
        Dim specification As New ReadPropertyMultipleSpecification()
        specification.ListOfReadAccessSpecifications.Add(New ReadAccessSpecification(New ObjectIdentifier(ObjectType.Device, 1001), PropertyIdentifier.ObjectName, PropertyIdentifier.Location))
        Dim request As New BcpProtocol.FieldBus.ReadPropertyMultipleRequest With {.NetworkNumber = Ahu1.NetworkNumber, .MacAddress = Ahu1.MacAddress, .ReadSpecification = specification}

        Dim transaction = m_Server.CommunicationManager.CreateTransaction(request)
        Assert.True(transaction.Execute())

        Dim results = DirectCast(transaction.ResponseObject, BcpProtocol.FieldBus.ReadPropertyMultipleSuccessResponse).ReadResult.ListOfReadAccessResults.Single().ListOfResults
        Assert.Equal("AHU1", results(0).ReadResult.PropertyValue.Value)
        Assert.Equal(ErrorCode.UnknownProperty, results(1).ReadResult.PropertyAccessError.ErrorCode.Value)
    End Sub

    <Fact>
    Public Sub FileWrittenToTheDeviceIsReadBack()
        Ahu1.WriteDeviceFile(1, 3, True, New Byte() {1, 2})

        Assert.Equal(New Byte() {&H4C, &H4F, &H47, 1, 2}, Ahu1.ReadDeviceFile(1, 0, 100, True))
        Assert.Equal(New Byte() {&H47, 1}, Ahu1.ReadDeviceFile(1, 2, 2, True))
    End Sub

    <Fact>
    Public Sub LocalDeviceIsReadFromTheStationDatabase()
        Dim gateway = DirectCast(m_Server.Networks("BACnet").Devices("Gateway"), BacnetDevice)

        Assert.Equal("Gateway", gateway.ReadObjectProperty(New ObjectIdentifier(ObjectType.Device, 1000), PropertyIdentifier.ObjectName, GetType(String)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
        m_StandIn.Kill()
        m_StandIn.Dispose()
    End Sub

End Class
