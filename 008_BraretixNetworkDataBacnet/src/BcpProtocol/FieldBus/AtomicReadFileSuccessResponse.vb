' Holds the decoded AtomicReadFile reply: the responding device's network number and MAC address,
' then the file data and its position fields, all as plain BCP members.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol.FieldBus

  Public Class AtomicReadFileSuccessResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    <BcpMember(2)> Public EndOfFile As Boolean
    <BcpMember(3)> Public StreamAccess As Boolean
    <BcpMember(4)> Public StartPosition As Integer
    <BcpMember(5)> Public FileData As Byte()
    <BcpMember(6)> Public Count As Integer

#End Region

  End Class

End Namespace
