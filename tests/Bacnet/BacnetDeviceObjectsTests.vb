Imports System.Net
Imports Braretix.Network.Data.Bacnet

''' <summary>
''' A BACnet device's objects read over BCP from the BCP stand-in (stubs/BcpServer) serving its sample station
''' (BcpStandIn.xml): AHU1 (instance 1001, no segmentation, ReadPropertyMultiple) lists a device, an analog
''' input, a file and a program object.
''' </summary>
Public Class BacnetDeviceObjectsTests
    Implements IDisposable

    Private ReadOnly m_StandIn As Process
    Private ReadOnly m_Server As New BacnetObjectServer()

    Public Sub New()
        Dim port As Integer
        m_StandIn = StartBcpStandIn(port)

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
    Public Sub DeviceObjectsLoadFromTheObjectListAndAreRead()
        Dim device = Ahu1

        Assert.Equal({"Device:1001", "AnalogInput:1", "File:1", "Program:1"},
                     device.Objects.Select(Function(o) o.ObjectType.ToString() & ":" & o.ObjectIdentifier.InstanceId).ToArray())
        Assert.Equal("LOG", device.GetObject(New ObjectIdentifier(ObjectType.File, 1)).Name)
        Assert.Equal(21.5F, device.GetObject(Of AnalogInput)(1).PresentValue)
    End Sub

    <Fact>
    Public Sub PresentValueWithUnitsIsWrittenAsReal()
        Dim input = Ahu1.GetObject(Of AnalogInput)(1)
        input.PresentValue = 23.5F
        input.PresentValueProperty.Save()

        Dim back = Ahu1.ReadObjectProperty(input.ObjectIdentifier, PropertyIdentifier.PresentValue, GetType(Single))
        Assert.IsType(Of Single)(back)
        Assert.Equal(23.5F, back)
    End Sub

    ''' <summary>GFX's and the Scheduler's busy check after a configuration write (032): Controller1 answers it, not busy, so the wait ends at once.</summary>
    <Fact>
    Public Sub ControllerOneAnswersTheBusyCheck()
        Dim controller = m_Server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1")
        Dim helper As New Braretix.Gpl.Model.Configuration.Bacnet.BacnetDeviceAsyncConfigurationHelper(New Braretix.Gpl.Model.Configuration.Bacnet.BacnetDeviceConfigurationProcessingTypeChecker())
        Assert.True(helper.IsConfigurationProcessedAsynchronously(controller))
        Assert.True(helper.WaitForConfigurationToBeProcessed(controller))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Dispose()
        m_StandIn.Kill()
        m_StandIn.Dispose()
    End Sub

End Class
