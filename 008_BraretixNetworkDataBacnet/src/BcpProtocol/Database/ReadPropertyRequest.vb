' Defines a database ReadProperty request addressed by a device handle string, and the reply it
' decodes into: a response code plus the property value as raw bytes.
#Region " Imports "

Imports Braretix.Network.Data.Bacnet.BcpProtocol
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol.Database

  ''' <summary>
  ''' GetType(ReadPropertySuccessResponse) resolves to the class below in this namespace, not to the
  ''' field-bus class of the same name.
  ''' </summary>
  <SuccessObjectTypeAttribute((GetType(ReadPropertySuccessResponse))), DatabaseServiceAttribute(DatabaseServiceType.ReadProperty)> _
  Public Class ReadPropertyRequest
    Inherits DatabaseRequest

#Region " Attributes "

    'Request
    <BcpMember(0)> Public DeviceHandle As String
    <BcpMember(1)> Public ObjectType As ObjectType
    <BcpMember(2)> Public ObjectInstance As Integer
    <BcpMember(3)> Public PropertyIdentifier As PropertyIdentifier
    <BcpMember(4)> Public PropertyArrayIndex As Integer = -1

#End Region

  End Class

  Public Class ReadPropertySuccessResponse

#Region " Atributes "

    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    <BcpMember(1)> Public PropertyValue As Byte()

#End Region

  End Class

End Namespace
