' Adds the device's network data to the common fields: domain id, subnet id, node id, Neuron and
' program ids as strings, a commissioned flag, and the count of LonMark objects.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class GetDeviceNetworkManagementSuccessResponse
        Inherits FieldBusSuccessResponse

        <BcpMember(100)>
        Public DomainId As String

        <BcpMember(101)>
        Public SubnetId As Integer

        <BcpMember(102)>
        Public NodeId As Integer

        <BcpMember(103)>
        Public NeuronId As String

        <BcpMember(104)>
        Public ProgramId As String

        <BcpMember(105)>
        Public IsCommissioned As Boolean

        <BcpMember(106)>
        Public NumberOfLonmarkObjects As Integer
    End Class
End Namespace
