' Wraps an AcknowledgeAlarm service request as a confirmed field-bus request with service number
' 0, and declares no success type of its own.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.Bacnet.Services.AlarmAndEventManagement
Imports Braretix.Network.Data.Bacnet.Services.DeviceAndNetworkManagement

#End Region

Namespace BcpProtocol.FieldBus

  ''' <summary>
  ''' The object used to send an AcknowledgeAlarm request.
  ''' </summary>
  <FieldBusService(0), PduType(Braretix.Network.Data.BcpProtocol.v3.FieldBus.PduType.ConfirmedRequest)> _
  Public Class AcknowledgeAlarmRequest
    Inherits FieldBusConfirmedRequest

#Region " Attributes "

    ''' <summary>
    ''' Pre-created so callers can fill its fields directly; it is sent through the ASN path as
    ''' member 100.
    ''' </summary>
    <AsnEncodedBcpMember(100, True)> Public ServiceParameters As AcknowledgeAlarmServiceRequest = New AcknowledgeAlarmServiceRequest()

#End Region

  End Class

End Namespace
