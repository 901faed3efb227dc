' Response holding a single job handle string as BcpMember 100, with no base class.
Imports Braretix.Network.Data.BcpProtocol.v3
Namespace Lon.AX.Protocol.v3
    Public Class AddMessageTagLinkSuccessResponse

        <BcpMember(100)> _
        Public JobHandle As String

        Public Sub New()


        End Sub
    End Class
End Namespace
