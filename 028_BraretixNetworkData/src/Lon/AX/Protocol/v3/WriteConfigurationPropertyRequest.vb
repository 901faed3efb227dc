' Request for field-bus service 1 whose success type is WriteConfigurationPropertySuccessResponse.
' It lists flags, offsets, byte-array values and affected LonMark object names.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <SuccessObjectType(GetType(WriteConfigurationPropertySuccessResponse))> _
    <FieldBusServiceAttribute(1)> _
    Public Class WriteConfigurationPropertyRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' All four lists are created empty along with the object.
        ''' </summary>
        <BcpMember(100)> Public Flags As New List(Of Integer)
        <BcpMember(101)> Public Offset As New List(Of Integer)
        <BcpMember(102)> Public Value As New List(Of Byte())
        <BcpMember(103)> Public AffectedLonMarkObjects As New List(Of String)

        Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
