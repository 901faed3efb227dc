' Holds the option flags that steer the nLight channel XML read. It also resolves a gateway type's
' wildcard string from an NLightChannelGatewayWildcardAttribute on the matching enum member.
Namespace Model.Configuration.IP.NLight
    Public Class NLightChannelXmlReadOptions
        Public Property AllowTypeChanges As Boolean = False
        Public Property AllowGatewayTypeChanges As Boolean = False
        Public Property AllowFirstBridge As Boolean = True
    End Class

    Public Class NLightChannelGatewayTypeHelper
        Public Shared Function IsWildcardSupported(ByVal gatewayType As NLightChannelGatewayType) As Boolean
            ' A gateway type counts as wildcard-capable only when its attribute supplies a
            ' non-empty string.
            Return Not String.IsNullOrEmpty(GetWildcard(gatewayType))
        End Function

        Public Shared Function GetWildcard(ByVal gatewayType As NLightChannelGatewayType) As String

            ' The member is found by the value's name. A value with no named member has a numeric
            ' ToString, so GetMember finds nothing and the result is String.Empty.
            Dim memInfo() = gatewayType.[GetType]().GetMember(gatewayType.ToString())


            If (memInfo.Length = 0) Then Return String.Empty


            ' Only the first attribute is used; inherited attributes are ignored because False is
            ' passed.
            Dim attribute = DirectCast(memInfo(0).GetCustomAttributes(GetType(NLightChannelGatewayWildcardAttribute), False).FirstOrDefault, NLightChannelGatewayWildcardAttribute)

            If (attribute Is Nothing) Then Return String.Empty

            Return attribute.Wildcard
        End Function
    End Class
End Namespace
