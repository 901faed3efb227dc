' Fields of a reject reply: a reserved value, the invoke id being rejected and the reason,
' numbered 0 to 2.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace BcpProtocol.FieldBus
Public Class RejectResponse
    <BcpMember(0)> _
    Public Reserved As Integer

    <BcpMember(1)> _
    Public OriginalInvokeId As Integer

    <BcpMember(2)> _
    Public RejectReason As RejectReason

End Class
End Namespace
