Namespace Lon.AX.Protocol.v3

    ''' <summary> Services of the LON field bus service class; values by position, as the server's. </summary>
    Public Enum FieldBusServiceCode
        ReadNetworkVariable
        WriteNetworkVariable
        ChangeNetworkVariableType
        GetNetworkVariableManagement
        GetNetworkVariableLink
        AddNetworkVariableLink
        RemoveNetworkVariableLink
        SendExplicitMessage
    End Enum

    ''' <summary> Result of one value of a LON field bus service. </summary>
    Public Enum FieldBusResponseCode
        OK
        Failed
    End Enum

End Namespace
