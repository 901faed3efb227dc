Namespace BcpProtocol.v3.Database

<DatabaseService(DatabaseServiceType.GetNetworkTree)> _
<SuccessObjectType(GetType(GetNetworkTreeSuccessResponse))> _
Public Class GetNetworkTreeRequest
    Inherits DatabaseRequest

    <BcpMember(0)> Public BuildMode As DatabaseTreeBuildMode

    ' StartPoint can be : nothing, "0" for local device name, or a valid network handle or a valid device handle
    <BcpMember(1)> Public StartPointHandle As String
    <BcpMember(2)> Public PropertiesToInclude As New List(Of String)
    <BcpMember(3)> Public VendorIdFilter As New List(Of String)
    ''' <summary>
    ''' Includes the local device unless the caller clears it.
    ''' </summary>
    <BcpMember(4)> Public IncludeLocalDevice As Boolean = True

    ''' <summary>
    ''' Defaults to 0 when the caller does not set it.
    ''' </summary>
    <BcpMember(5)> Public Depth As Integer = 0

End Class

Public Class GetNetworkTreeSuccessResponse
    <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
    ''' <summary>
    ''' The tree arrives as one XML string.
    ''' </summary>
    <BcpMember(1)> Public XmlTree As String
End Class

End Namespace
