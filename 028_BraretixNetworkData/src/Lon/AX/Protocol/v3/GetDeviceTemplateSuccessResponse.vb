Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class GetDeviceTemplateSuccessResponse
        Inherits FieldBusSuccessResponse


        ''' <summary>
        '''   Returns the XML template if successful.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(101)>
        Public XmlTemplate As String

        ''' <summary>
        '''   Template name, BASECORE 1.4 compliant name for file integration
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(102)>
        Public XmlTemplateName As String

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
