' Links M-Bus device resources in a project to M-Bus device information, in both directions.
' GetResourceFromInfo finds a matching resource through GetExistingResourceFromInfo, or creates a
' new one in Full addressing mode. CopyInfoToResource then fills that resource.
' GetInfoFromResource goes the other way. In Full mode it builds the info from the stored values.
' In any other mode it runs a discovery scan of one primary address and blocks the calling thread
' until the scan finishes or about ten seconds pass.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Data.MBus
Imports Braretix.Network.Data

Namespace Model.Configuration.IP.MBus
    Public NotInheritable Class MBusDeviceHelper

        ''' <summary>
        ''' Get a M-Bus device resource for a specific project.
        ''' </summary>
        ''' <param name="project">The project.</param>
        ''' <param name="deviceInfo">The device information.</param>
        ''' <returns>The resource or <c>Nothing</c> if the resource doesn't exist.</returns>
        Public Shared Function GetExistingResourceFromInfo(project As Project, deviceInfo As MBusDeviceInfo) As MBusDeviceResource
            ' Returns the first resource that matches, or Nothing. A stored address or
            ' manufacturer id of 0 counts as unset, so a resource with 0 in the compared field
            ' never matches, even a device that also reports 0.
            Return project.ResourceManager.GetResources(Of MBusDeviceResource)(True).FirstOrDefault(
                Function(r)
                    ' In Full addressing mode the match uses the secondary address, plus the
                    ' manufacturer id when the resource supports it. In every other mode it uses
                    ' the primary address only.
                    If r.AddressingMode.Value = MBusDeviceAddressingMode.Full Then
                        If r.IsManufacturerIdSupported Then
                            ' Example: a resource with secondary address 12345678 and manufacturer
                            ' id 0 never matches, whatever the device info holds.
                            Return r.SecondaryAddress.Value <> 0 AndAlso
                                   r.ManufacturerId.Value <> 0 AndAlso
                                   r.SecondaryAddress.Value = CLng(deviceInfo.SecondaryAddress) AndAlso
                                   r.ManufacturerId.Value = deviceInfo.ManufacturerId
                        Else
                            Return r.SecondaryAddress.Value <> 0 AndAlso
                                   r.SecondaryAddress.Value = CLng(deviceInfo.SecondaryAddress)
                        End If
                    Else
                        Return r.PrimaryAddress.Value <> 0 AndAlso
                               r.PrimaryAddress.Value = deviceInfo.PrimaryAddress
                    End If
                End Function)
        End Function

        ''' <summary>
        ''' Copy M-Bus device information in a <see cref="MBusDeviceResource"/>.
        ''' </summary>
        Public Shared Sub CopyInfoToResource(info As MBusDeviceInfo, resource As MBusDeviceResource)
            ' The primary address is copied in every addressing mode.
            resource.PrimaryAddress.Value = info.PrimaryAddress

            ' The resource's addressing mode must already be set, because it decides whether the
            ' secondary address and manufacturer id are copied or cleared. CInt raises
            ' OverflowException for a secondary address above Integer.MaxValue.
            If resource.AddressingMode.Value = MBusDeviceAddressingMode.Full Then
                resource.SecondaryAddress.Value = CInt(info.SecondaryAddress)
                resource.ManufacturerId.Value = info.ManufacturerId
            Else
                resource.SecondaryAddress.Value = Nothing
                resource.ManufacturerId.Value = Nothing
            End If

            ' The communication speed is copied in every mode.
            resource.Speed.Value = info.CommunicationSpeed
        End Sub

        ''' <summary>
        ''' Get a M-Bus device resource for a specific project.
        ''' If the resource doesn't exist so empty it is returned ready to be filled.
        ''' </summary>
        ''' <param name="project">The project.</param>
        ''' <param name="deviceInfo">The device information.</param>
        ''' <returns>The resource.</returns>
        Public Shared Function GetResourceFromInfo(project As Project, deviceInfo As MBusDeviceInfo) As MBusDeviceResource
            Dim resource As MBusDeviceResource = GetExistingResourceFromInfo(project, deviceInfo)

            If resource Is Nothing Then
                ' A new resource is set to Full mode before it is returned. A later
                ' CopyInfoToResource call then copies the secondary address and manufacturer id
                ' instead of clearing them. The new resource is not filled here; that is left to
                ' the caller.
                Dim createdResource As MBusDeviceResource = CType(project.ResourceManager.CreateNextResource(GetType(MBusDeviceResource), Nothing, String.Empty, True), MBusDeviceResource)
                createdResource.AddressingMode.Value = MBusDeviceAddressingMode.Full
                Return createdResource
            End If

            Return resource
        End Function

        ''' <summary>
        ''' Discover the M-Bus device matching with the resource addressing mode and information.
        ''' </summary>
        Public Shared Function GetInfoFromResource(resource As MBusDeviceResource) As MBusDeviceInfo
            ' Full mode needs no bus traffic. CUInt raises OverflowException if the stored
            ' secondary address is negative.
            If resource.AddressingMode.Value = MBusDeviceAddressingMode.Full Then
                Dim info As MBusDeviceInfo = Platform.CreateSurrogateInstance(Of MBusDeviceInfo)(resource.DevicePlatform)
                info.PrimaryAddress = resource.PrimaryAddress.Value
                info.SecondaryAddress = CUInt(resource.SecondaryAddress.Value)
                info.ManufacturerId = resource.ManufacturerId.Value
                Return info
            Else
                Dim discoveryCompleted As Boolean = False
                Dim discoveryManager As MBusDiscoveryManager = Platform.CreateSurrogateInstance(Of MBusDiscoveryManager)(resource.DevicePlatform, resource.DevicePlatform.Device)
                Dim parameters As MBusDeviceDiscoveryRequestParameters = discoveryManager.CreateDevicesDiscoveryParameters()
                parameters.DiscoveryMode.Value = MBusDiscoveryMode.Primary
                ' With MeterLow equal to MeterHigh the scan covers one address only. For primary
                ' address 5, only address 5 is scanned.
                parameters.MeterLow.Value = resource.PrimaryAddress.Value
                parameters.MeterHigh.Value = resource.PrimaryAddress.Value
                ' Only the resource's configured speed is tried, converted to the flag form the
                ' parameters expect.
                parameters.CommunicationSpeeds.Value = MBusSerialSpeedToFlag(resource.Speed.Value)
                ' The handler sets the flag captured by the polling loop below. Reaching the Idle
                ' state or 100 percent both count as finished.
                AddHandler discoveryManager.DiscoveryStateChanged, Sub(sender As Object, e As MBusDiscoveryStateChangedEventArgs)
                                                                       If e.State = MBusDiscoverState.Idle OrElse
                                                                          e.Percentage >= 100 Then
                                                                           discoveryCompleted = True
                                                                       End If
                                                                   End Sub
                Dim results As MBusDeviceInfoCollection = Platform.CreateSurrogateInstance(Of MBusDeviceInfoCollection)(resource.DevicePlatform)
                ' The manager fills the results collection passed here.
                discoveryManager.StartDevicesDiscovery(parameters, results)

                Dim startTime As Date = Date.Now
                Dim timeout As New TimeSpan(0, 0, 10)

                ' The flag is checked once a second, and the loop gives up after 10 seconds.
                ' Because the check comes after each sleep, a scan still running at 9.9 s holds
                ' the thread until about 10.9 s.
                While Not discoveryCompleted AndAlso (Date.Now - startTime) < timeout
                    Thread.Sleep(1000)
                End While

                ' Discovery is stopped whether it finished or timed out.
                discoveryManager.StopDevicesDiscovery()

                ' Results are filtered again by primary address, so only devices at the requested
                ' address count.
                Dim devices As List(Of MBusDeviceInfo) = results.Where(Function(d) d.PrimaryAddress = resource.PrimaryAddress.Value).ToList

                ' Exactly one device must be found. Both zero and several matches throw, so this
                ' branch never returns Nothing.
                If devices.Count > 1 Then
                    Throw New Exception(String.Format("Found '{0}' M-Bus devices with primary address '{1}'", devices.Count, resource.PrimaryAddress.Value))
                End If

                If devices.Count = 0 Then
                    Throw New Exception(String.Format("No unique M-Bus device found with primary address '{0}'", resource.PrimaryAddress.Value))
                End If

                Return devices.FirstOrDefault
            End If
        End Function

        ''' <summary>
        ''' Converts a single configured speed into the matching flag value. A speed not listed
        ''' falls back to the 300 baud flag.
        ''' </summary>
        Private Shared Function MBusSerialSpeedToFlag(speed As MBusSerialSpeed) As MBusSerialSpeedFlags
            Select Case speed
                Case MBusSerialSpeed.Speed300
                    Return MBusSerialSpeedFlags.Speed300
                Case MBusSerialSpeed.Speed600
                    Return MBusSerialSpeedFlags.Speed600
                Case MBusSerialSpeed.Speed1200
                    Return MBusSerialSpeedFlags.Speed1200
                Case MBusSerialSpeed.Speed2400
                    Return MBusSerialSpeedFlags.Speed2400
                Case MBusSerialSpeed.Speed4800
                    Return MBusSerialSpeedFlags.Speed4800
                Case MBusSerialSpeed.Speed9600
                    Return MBusSerialSpeedFlags.Speed9600
                Case MBusSerialSpeed.Speed19200
                    Return MBusSerialSpeedFlags.Speed19200
                Case MBusSerialSpeed.Speed38400
                    Return MBusSerialSpeedFlags.Speed38400
                Case Else
                    Return MBusSerialSpeedFlags.Speed300
            End Select
        End Function
    End Class
End Namespace
