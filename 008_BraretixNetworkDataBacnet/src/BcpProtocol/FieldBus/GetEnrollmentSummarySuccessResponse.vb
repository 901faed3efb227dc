' Holds the decoded reply. ServiceResponse is ASN-decoded straight into a
' GetEnrollmentSummaryServiceResponse because the decoder passes the member's declared type.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding
Imports Braretix.Network.Data.Bacnet.Services.AlarmAndEventManagement

#End Region

Namespace BcpProtocol.FieldBus

  Public Class GetEnrollmentSummarySuccessResponse

#Region " Atributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()
    <AsnEncodedBcpMember(2, True)> Public ServiceResponse As GetEnrollmentSummaryServiceResponse

#End Region

  End Class

End Namespace
