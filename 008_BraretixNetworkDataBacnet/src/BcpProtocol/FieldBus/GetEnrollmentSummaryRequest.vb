' Wraps a GetEnrollmentSummary service request as a confirmed request with service number 4.
' UnconfirmedPrivateTransferRequest uses the same number, so only the PDU type written at offset 8
' tells the two frames apart.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.Bacnet.Services.AlarmAndEventManagement
Imports Braretix.Network.Data.Bacnet.Services.DeviceAndNetworkManagement

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send a GetEnrollmentSummary request.
  ''' </summary>
  <FieldBusService(4), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest),
  SuccessObjectTypeAttribute(GetType(GetEnrollmentSummarySuccessResponse))>
  Public Class GetEnrollmentSummaryRequest
    Inherits FieldBusConfirmedRequest

#Region " Atributes "

    ''' <summary>
    ''' Pre-created and sent through the ASN path as member 100.
    ''' </summary>
    <AsnEncodedBcpMember(100, True)> Public ServiceParameters As GetEnrollmentSummaryServiceRequest = New GetEnrollmentSummaryServiceRequest()

#End Region

  End Class

End Namespace
