' Generic success reply for database requests; it carries only the response code, filled through
' member slot 0.
Namespace BcpProtocol.v3.Database

Public Class DatabaseSuccessResponse

    <BcpMember(0)> Private m_ResponseCode As DatabaseResponseCode
    Public ReadOnly Property ResponseCode() As DatabaseResponseCode
        Get
            Return Me.m_ResponseCode
        End Get
    End Property

End Class

End Namespace
