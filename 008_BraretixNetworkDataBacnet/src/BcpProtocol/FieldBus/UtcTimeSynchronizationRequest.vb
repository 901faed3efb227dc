' Unconfirmed request for field-bus service 9 that carries a network number and MAC address as
' members 1 and 2.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol.FieldBus
<FieldBusService(9)> _
<PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.UnconfirmedRequest)> _
Public Class UtcTimeSynchronizationRequest
    Inherits FieldBusUnconfirmedRequest

    <BcpMember(1)> _
    Public NetworkNumber As Integer
    <BcpMember(2)> _
    Public MacAddress() As Byte

End Class
End Namespace
