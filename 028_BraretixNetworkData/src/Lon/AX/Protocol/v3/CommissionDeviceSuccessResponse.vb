Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class CommissionDeviceSuccessResponse
        ''' <summary>
        '''   Returns the job handle to query the state when the request is not synchronous or not completed.
        ''' </summary>
        ''' <remarks></remarks>
        <BcpMember(1)>
        Public JobHandle As String

        Public Sub New()
        End Sub
    End Class
End Namespace
