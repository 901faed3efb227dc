Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <PduTypeAttribute(PduType.ConfirmedRequest)> _
Public Class FieldBusConfirmedRequest
        Inherits FieldBusRequest
        ''' <summary>
        ''' Gets or sets the name of the network interface to open.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(0)>
        Public NetworkInterfaceName As String
        ''' <summary>
        ''' Gets or sets the name of the device instance.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(1)>
        Public DeviceHandle As String
        ''' <summary>
        ''' Gets or sets the subnet of the device to retrieve state.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(2)>
        Public DeviceSubnetId As Integer
        ''' <summary>
        ''' Gets or sets the Id of the device ot retrieve the state.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(3)>
        Public DeviceNodeId As Integer

    End Class
End Namespace
