' Default field-bus error reply. DecodeFieldBusResponse casts to this type and copies ErrorClass
' and ErrorCode into the exception it throws.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

#End Region

Namespace BcpProtocol.FieldBus

  Public Class FieldBusErrorResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    <BcpMember(2)> Public ErrorClass As ErrorClass
    <BcpMember(3)> Public ErrorCode As ErrorCode

#End Region

  End Class

End Namespace
