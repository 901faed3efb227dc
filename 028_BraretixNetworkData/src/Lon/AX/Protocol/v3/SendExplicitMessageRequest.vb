' Defines a confirmed request that sends one explicit message, made of a code, a flag and a byte
' payload, and a success response that returns a message code and bytes.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.SendExplicitMessage), SuccessObjectType(GetType(SendExplicitMessageSuccessResponse))> Public Class SendExplicitMessageRequest
        Inherits FieldBusConfirmedRequest

        <BcpMember(100)> Public MessageCode As Int32

        <BcpMember(101)> Public RequestResponse As Boolean

        ''' <summary>
        ''' MessageData is a single byte array with no initializer, so it is Nothing until it is
        ''' set.
        ''' </summary>
        <BcpMember(102)> Public MessageData As Byte()

    End Class

    Public Class SendExplicitMessageSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)> Public MessageCode As Int32

        <BcpMember(101)> Public MessageData As Byte()

    End Class

End Namespace
