' Holds a decoded I-Have announcement: the sender's address and device instance, and the type,
' instance and name of the object it reports.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Encoding

#End Region

Namespace BcpProtocol.FieldBus

  Public Class IHaveResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()

    <BcpMember(2)> Public DeviceObjectInstance As Integer
    <BcpMember(3)> Public ObjectType As ObjectType
    <BcpMember(4)> Public ObjectInstance As Integer
    <BcpMember(5)> Public ObjectName As String
    ''' <summary>
    ''' Stays UTF8 unless the decoder assigns another value.
    ''' </summary>
    <BcpMember(6)> Public CharSetEncoding As AsnCharacterEncoding = AsnCharacterEncoding.UTF8

#End Region

  End Class

End Namespace
