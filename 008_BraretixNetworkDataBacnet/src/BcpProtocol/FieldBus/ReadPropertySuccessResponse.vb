' Holds the decoded ReadProperty reply, which echoes the object and property that were read.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Services.DataSharing

#End Region

Namespace BcpProtocol.FieldBus

  Public Class ReadPropertySuccessResponse

#Region " Atributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()

    'Response
    <BcpMember(2)> Public ObjectType As ObjectType
    <BcpMember(3)> Public ObjectInstance As Integer
    ''' <summary>
    ''' Declared as Integer, not as the PropertyIdentifier enum that the request uses.
    ''' </summary>
    <BcpMember(4)> Public PropertyIdentifier As Integer
    <BcpMember(5)> Public PropertyArrayIndex As Integer
    ''' <summary>
    ''' A plain BCP member, so the value stays as raw bytes for the caller to interpret.
    ''' </summary>
    <BcpMember(6)> Public PropertyValue As Byte()

#End Region

  End Class

End Namespace
