' Ties a Modbus device to the RS-485 network it is attached to. On update, the device's
' attached-network number is rewritten from the network's index plus one and saved.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPModbusNetworkResourceBindingInfoReferenceInfo
    Inherits ExplicitReferenceInfo

    Public ReadOnly Property ModbusNetworkResource() As IPModbusRS485NetworkResource
      Get
        Return CType([To], IPModbusRS485NetworkResource)
      End Get
    End Property

    Public ReadOnly Property ModbusDeviceResource() As IPModbusDeviceResource
      Get
        Return CType(From.Owner, IPModbusDeviceResource)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal owner As IPModbusRS485NetworkResource, ByVal info As IPModbusDeviceResource)
      MyBase.New(referenceable, info, owner)
    End Sub


    Protected Overrides Sub Update()
      ' The number is one-based, so the network at index 0 is stored as 1.
      ModbusDeviceResource.AttachedNetwork.FastSetValue(ModbusNetworkResource.Index + 1)
      ModbusDeviceResource.AttachedNetwork.Save()
    End Sub
  End Class
End Namespace
