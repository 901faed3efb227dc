' Request for field-bus service 20, marked as a confirmed-request PDU. Its success type is
' GetDeviceTemplateSuccessResponse, and it adds only a generation mode as BcpMember 101.
Imports Braretix.Network.Data.BcpProtocol.v3

Namespace Lon.AX.Protocol.v3

    <SuccessObjectType(GetType(GetDeviceTemplateSuccessResponse))> _
    <FieldBusServiceAttribute(20)> _
    <PduTypeAttribute(PduType.ConfirmedRequest)> _
    Public Class GetDeviceTemplateRequest
        Inherits FieldBusConfirmedRequest

        ''' <summary>
        ''' The values are set to 0 and 1 explicitly. A new request starts in FromFile mode.
        ''' </summary>
        Public Enum TemplateGenerationMode As Integer
            FromFile = 0
            FromDevice = 1
        End Enum

        ''' <summary>
        ''' Gets or sets the mode used to generate the device template.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(101)>
        Public GenerationMode As TemplateGenerationMode = TemplateGenerationMode.FromFile

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
