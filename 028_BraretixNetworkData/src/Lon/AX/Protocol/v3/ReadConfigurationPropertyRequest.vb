' Request for field-bus service 0 whose success type is ReadConfigurationPropertySuccessResponse.
' Reads are described by four lists: constant flags, read-from-device flags, offsets and lengths.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <FieldBusServiceAttribute(0)> _
    <SuccessObjectType(GetType(ReadConfigurationPropertySuccessResponse))> _
    Public Class ReadConfigurationPropertyRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' Each list is created empty, so entries can be added at once.
        ''' </summary>
        <BcpMember(100)> _
        Public IsConstant As New List(Of Boolean)
        <BcpMember(101)> _
        Public ReadFromDevice As New List(Of Boolean)
        <BcpMember(102)> _
        Public Offset As New List(Of Integer)
        <BcpMember(103)> _
        Public Length As New List(Of Integer)

        Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
