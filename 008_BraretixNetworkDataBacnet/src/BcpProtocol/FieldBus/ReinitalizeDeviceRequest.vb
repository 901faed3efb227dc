' Confirmed request for field-bus service 20. It carries the reinitialization state, a password
' and a character-set encoding as members 100 to 102.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol.FieldBus
<FieldBusService(20)> _
<PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
Public Class ReinitalizeDeviceRequest
    Inherits FieldBusConfirmedRequest
    <BcpMember(100)> _
    Public ReinitializationState As ReinitializationState
    <BcpMember(101)> _
    Public Password As String
    <BcpMember(102)> _
    Public CharSetEncoding As Integer
End Class
End Namespace
