' Adds the device's compatibility level and four status flags (V3 compatible, initialized,
' configuration properties in sync, opened) to the common response fields.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class GetDeviceInterfaceSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)>
        Public CompatibilityLevel As Integer

        <BcpMember(101)>
        Public IsV3Compatible As Boolean

        <BcpMember(102)>
        Public IsInitialized As Boolean

        <BcpMember(103)>
        Public IsConfigurationPropertyInSync As Boolean

        <BcpMember(104)>
        Public IsOpened As Boolean

    End Class
End Namespace
