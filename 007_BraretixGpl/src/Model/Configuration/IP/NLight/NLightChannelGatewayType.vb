' Lists how a channel gateway is chosen. Local and First also carry a wildcard name attribute,
' while Undefined and SpecificBridge have only a display description.
Imports System.ComponentModel

Namespace Model.Configuration.IP.NLight
    Public Enum NLightChannelGatewayType
        <Description("Undefined")> Undefined = 0

        '' Local interface name wildcard
        <Description("Local interface")> <NLightChannelGatewayWildcard("ECY")> Local = 1

        '' First bridge name wildcard
        <Description("First bridge")> <NLightChannelGatewayWildcard("FIRST")> First = 2

        <Description("Specific")> SpecificBridge = 3
    End Enum
End Namespace
