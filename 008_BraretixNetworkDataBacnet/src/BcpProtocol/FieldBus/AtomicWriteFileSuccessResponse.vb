' Holds the decoded AtomicWriteFile reply: the responding device's address and the start position
' it reports.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol.FieldBus

  Public Class AtomicWriteFileSuccessResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    <BcpMember(2)> Public StartPosition As Integer

#End Region

  End Class

End Namespace
