' Default success type declared on FieldBusRequest; it holds only the device's network number and
' MAC address.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol.FieldBus

  Public Class FieldBusSuccessResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()

#End Region

  End Class

End Namespace
