Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusServiceAttribute(15)> _
    <SuccessObjectType(GetType(AddMessageTagLinkSuccessResponse))> _
    Public Class AddMessageTagLinkRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' Get or set the message tag name of the device to binds.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(101)> _
        Public SourceTagName As String

        ''' <summary>
        ''' Get or set the device name of the device to bind to.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(102)> _
        Public DestinationDeviceHandle As String

        ''' <summary>
        ''' Get or set the sub net ID of the device to bind to.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(103)> _
        Public DestinationDeviceSubnetId As Integer

        ''' <summary>
        ''' Get or set the node ID of the device to bind to.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(104)> _
        Public DestinationDeviceNodeId As Integer

        ''' <summary>
        ''' Get or set the message tag name of the device to bind to.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(105)> _
        Public DestinationTagName As String

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
