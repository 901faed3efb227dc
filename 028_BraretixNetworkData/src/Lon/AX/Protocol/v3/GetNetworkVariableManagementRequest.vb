' Defines a request that asks for management details of several network variables at once, and a
' response whose arrays carry type index, type scope, program id, selector and response codes.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.GetNetworkVariableManagement), SuccessObjectType(GetType(GetNetworkVariableManagementSuccessResponse))> Public Class GetNetworkVariableManagementRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' These lists are created at construction, so a new request starts with empty lists rather
        ''' than Nothing.
        ''' </summary>
        <BcpMember(100)> Public NetworkVariableIndex As New List(Of Integer)

        <BcpMember(101)> Public FromDevice As New List(Of Boolean)

        <BcpMember(102)> Public AuthentificationRequired As New List(Of Boolean)

    End Class

    Public Class GetNetworkVariableManagementSuccessResponse
        Inherits FieldBusSuccessResponse

        ''' <summary>
        ''' These arrays are Nothing on a new instance, and ValueResponseCode is an array of
        ''' FieldBusResponseCode values rather than a single code.
        ''' </summary>
        <BcpMember(100)> Public TypeIndex As Integer()
        <BcpMember(101)> Public TypeScope As Integer()
        <BcpMember(102)> Public ProgramId As String()
        <BcpMember(103)> Public Selector As Integer()
        <BcpMember(104)> Public ValueResponseCode As FieldBusResponseCode()

    End Class

End Namespace
