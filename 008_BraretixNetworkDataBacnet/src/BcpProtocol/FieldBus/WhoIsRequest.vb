' Unconfirmed request for field-bus service 8 that carries a low and high device instance. Each
' bound stays -1 unless set, and DatabaseSuccessResponse is registered as its success type.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Namespace BcpProtocol.FieldBus
<SuccessObjectType(GetType(DatabaseSuccessResponse))> _
<FieldBusService(8)> _
<PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.UnconfirmedRequest)> _
Public Class WhoIsRequest
    Inherits FieldBusUnconfirmedRequest
    <BcpMember(100)> _
    Public DeviceLowInstance As Integer = -1
    <BcpMember(101)> _
    Public DeviceHighInstance As Integer = -1

End Class

End Namespace
