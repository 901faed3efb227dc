Namespace Lon.AX.Protocol.v3

    ''' <summary> Services of the LON field bus service class; numbered after the services the request classes number themselves (0 to 20), so that no two share a number. </summary>
    Public Enum FieldBusServiceCode
        ReadNetworkVariable = 21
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
