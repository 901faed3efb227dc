Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    <SuccessObjectType(GetType(CommissionDeviceSuccessResponse))> _
    <FieldBusServiceAttribute(19)> _
    <PduTypeAttribute(PduType.ConfirmedRequest)> _
    Public Class CommissionDeviceRequest
        Inherits FieldBusRequest

        ''' <summary>
        ''' Gets or sets the name of the device instance to commission.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(100)>
        Public DeviceHandle As New List(Of String)

        ''' <summary>
        ''' Gets or sets the Neuron ID of the device to commission
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(101)>
        Public NeuronId As New List(Of String)

        <BcpMember(102)>
        Public VerifyAndUnbindNv As Boolean

        ''' <summary>
        '''   Should the alias table be cleared or not ?
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(103)>
        Public ClearALiasTable As Boolean

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
