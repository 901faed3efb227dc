Imports Braretix.Network.Data.Roles

Namespace BcpProtocol

    ''' <summary>
    ''' A connection to a server that knows the user logged on.
    ''' </summary>
    Public Interface IConnection

        Function GetUserInfo() As BcpUser

    End Interface

End Namespace
