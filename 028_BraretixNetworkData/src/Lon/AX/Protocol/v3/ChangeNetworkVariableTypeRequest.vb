' Defines a confirmed request that changes the types of network variables and its success
' response, which reports whether the change was postponed and gives a job handle. The request
' inherits FieldBusConfirmedRequest and numbers its own fields from 100.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusService(FieldBusServiceCode.ChangeNetworkVariableType), SuccessObjectType(GetType(ChangeNetworkVariableTypeSuccessResponse))> Public Class ChangeNetworkVariableTypeRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' Each field is a list initialized on construction, so one request can describe several
        ''' variables and an unfilled request holds empty lists instead of Nothing.
        ''' </summary>
        <BcpMember(100)> Public NetworkVariableIndex As New List(Of Integer)

        <BcpMember(101)> Public IsConfigurationProperty As New List(Of Boolean)

        <BcpMember(102)> Public ComponentIndex As New List(Of Integer)

        <BcpMember(103)> Public TypeScope As New List(Of Integer)

        <BcpMember(104)> Public TypeIndex As New List(Of Integer)

        <BcpMember(105)> Public ProgramId As New List(Of String)

    End Class

    Public Class ChangeNetworkVariableTypeSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)> Public IsPostponed As Boolean
        <BcpMember(101)> Public JobHandle As String

    End Class

End Namespace
