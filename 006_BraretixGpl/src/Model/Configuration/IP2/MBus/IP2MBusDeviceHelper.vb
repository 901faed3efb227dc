Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports DRNMbus = Braretix.Gpl.Network.Data.MBus
Namespace Model.Configuration.IP2.MBus
''' <summary>
''' Helper to simplify the use of the resource.
''' </summary>
Public NotInheritable Class IP2MBusDeviceHelper
    ''' <summary>
    ''' Copies the information of the given <see cref="DRNMbus.IP2MBusDeviceInfo"/> to the specified <see cref="IP2MBusDeviceResource"/>.
    ''' </summary>
    ''' <param name="info">The information object.</param>
    ''' <param name="resource">The resource.</param>
    Public Shared Sub CopyInfoToResource(info As DRNMbus.IP2MBusDeviceInfo, resource As IP2MBusDeviceResource)
        ' PrimaryAddress, ManufacturerId and Speed take the info values as they are; only the
        ' secondary address goes through a conversion.
        resource.PrimaryAddress.Value = info.PrimaryAddress
        resource.SecondaryAddress.Value = CInt(info.SecondaryAddress)
        resource.ManufacturerId.Value = info.ManufacturerId
        resource.Speed.Value = info.CommunicationSpeed
    End Sub

    ''' <summary>
    ''' Generates a <see cref="DRNMbus.IP2MBusDeviceInfo"/> object from the given resource.
    ''' </summary>
    ''' <param name="resource">The resource.</param>
    Public Shared Function GetInfoFromResource(resource As IP2MBusDeviceResource) As DRNMbus.IP2MBusDeviceInfo
        ' The CType throws InvalidCastException unless the base helper returns an
        ' IP2MBusDeviceInfo for this resource.
        Dim info = CType(MBusDeviceHelper.GetInfoFromResource(resource), DRNMbus.IP2MBusDeviceInfo)

        ' The object name replaces the key only in secondary addressing; in primary mode the key
        ' set by the base helper is kept.
        If resource.AddressingMode.Value = MBusDeviceAddressingMode.Full Then
            info.Key = resource.ObjectName.Value()
        End If

        Return info
    End Function
End Class
End Namespace
