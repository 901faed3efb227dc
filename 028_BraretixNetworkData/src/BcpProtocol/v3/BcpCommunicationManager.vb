Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Roles
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Namespace BcpProtocol.v3
''' <summary>
''' Base class that owns one TCP connection to a controller, its incoming message reader and its
''' sequence counter. Subclasses decide which transaction type CreateTransaction returns, and every
''' request sent by Connect and the private helpers goes through it.
''' </summary>
Public MustInherit Class BcpCommunicationManager

#Region "Declarations - Constants"

    ''' <summary>
    ''' In seconds. Connect multiplies it by 1000 for the socket timeouts, so 30 gives 30000 ms.
    ''' </summary>
    Public Const DefaultReadWriteTimeOut As Integer = 30
    ''' <summary>
    ''' Sent with every SetSessionSettings request, so the client declares version 3.0.
    ''' </summary>
    Private Const ProtocolMajorVersion As Integer = 3
    Private Const ProtocolMinorVersion As Integer = 0

    ''' <summary>
    ''' Minimum protocol version supporting BCP GetUserInfo transaction
    ''' </summary>
    ''' <remarks></remarks>
    Private Const GetUserInfoMinProtocolVersion As String = "3.7"

#End Region

#Region "Declarations - Locals"

    Private m_ServerEndPoint As IPEndPoint
    ''' <summary>
    ''' Read only when Connect builds the client. Changing it later does not alter the send timeout
    ''' of an open connection.
    ''' </summary>
    Private m_DefaultTimeOut As Integer = DefaultReadWriteTimeOut
    Private WithEvents m_Client As TcpClient
    Private WithEvents m_Stream As NetworkStream
    Private WithEvents m_IncomingMessageManager As BcpIncomingMessageManager
    Private m_SequenceNumberGenerator As BcpSequenceNumberGenerator
    Private m_ServerInfo As GetServerInfoSuccessResponse
    Private m_User As BcpUser
    ''' <summary>
    ''' Exposed to the assembly through TransactionLockingObject. The same instance is kept for the
    ''' object's whole life, across reconnects.
    ''' </summary>
    Private ReadOnly m_TransactionLockingObject As New Object

#End Region

#Region "Declarations - Events"

    Public Event MessageReceived(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
    Public Event ConnectionLost(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Properties"

    Public ReadOnly Property ServerEndPoint() As IPEndPoint
        Get
            Return Me.m_ServerEndPoint
        End Get
    End Property

    ''' <summary>
    ''' In seconds, like DefaultReadWriteTimeOut.
    ''' </summary>
    Public Property DefaultTimeOut() As Integer
        Get
            Return Me.m_DefaultTimeOut
        End Get
        Set(ByVal value As Integer)
            Me.m_DefaultTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' False before the first Connect and after Disconnect. Otherwise it is TcpClient.Connected,
    ''' which reflects the last socket operation and can stay True after the peer drops until a read
    ''' or write fails.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean
        Get
            If Me.m_Client Is Nothing Then Return False
            Return Me.m_Client.Connected
        End Get
    End Property

    Public ReadOnly Property ServerInfo() As GetServerInfoSuccessResponse
        Get
            Return Me.m_ServerInfo
        End Get
    End Property

    Friend ReadOnly Property TransactionLockingObject() As Object
        Get
            Return Me.m_TransactionLockingObject
        End Get
    End Property

    Protected ReadOnly Property Stream() As NetworkStream
        Get
            Return Me.m_Stream
        End Get
    End Property

    Public ReadOnly Property User() As BcpUser
        Get
            Return Me.m_User
        End Get
    End Property

#End Region

#Region "Methods - Connection Control - Public"

    Public Sub Connect(ByVal serverEndPoint As IPEndPoint, _
                       ByVal authenticationCode As String)
        Me.Connect(serverEndPoint, authenticationCode, CType(Nothing, List(Of BcpTunnelEndPointInfo)))
    End Sub

    ''' <summary>
    ''' Connects, then either logs in with authenticationCode or, when tunnelsInfo is not Nothing,
    ''' opens the tunnels instead. In that case authenticationCode is not used and each endpoint's
    ''' own credentials apply. Server and user information are read last.
    ''' </summary>
    Public Sub Connect(ByVal serverEndPoint As IPEndPoint, _
                       ByVal authenticationCode As String, _
                       ByVal tunnelsInfo As List(Of BcpTunnelEndPointInfo))

        'Store the informations required to connect with the server
        Me.m_ServerEndPoint = serverEndPoint

        'Instantiate the network client
        Me.m_Client = New TcpClient(Me.m_ServerEndPoint.AddressFamily)
        ' Seconds to milliseconds: 30 becomes 30000.
        Me.m_Client.ReceiveTimeout = Me.m_DefaultTimeOut * 1000
        Me.m_Client.SendTimeout = Me.m_DefaultTimeOut * 1000

        Try

            'Connect the client
            Me.m_Client.Connect(Me.m_ServerEndPoint)

            'Retrieve the stream and initialize it
            Me.m_Stream = Me.m_Client.GetStream()
            ' This sets the same socket receive timeout as ReceiveTimeout above and replaces it,
            ' so the background reader can wait between messages without timing out. The send
            ' timeout stays as set.
            Me.m_Stream.ReadTimeout = Timeout.Infinite

            'Instantiate and start the message manager
            Me.m_IncomingMessageManager = New BcpIncomingMessageManager(Me.m_Stream)
            ' A new generator for each connection, so numbering starts over on reconnect.
            Me.m_SequenceNumberGenerator = New BcpSequenceNumberGenerator()

            ' Started before any transaction, so responses to the requests below can be picked up.
            Me.m_IncomingMessageManager.Start()

        Catch ex As SocketException

            ErrorManager.LogErrorBackgroundOnly(ex)
            Me.m_Client.Close()
            Me.m_Client = Nothing

            'Rethrow
            Throw

        Catch ex As InvalidOperationException

            ErrorManager.LogErrorBackgroundOnly(ex)

            'Rethrow
            Throw

        End Try

        ' The socket is open from here on, so any failure goes through Disconnect before
        ' rethrowing. An empty but non-Nothing list still takes the tunnel branch: only session
        ' settings are sent and no login happens.
        Try
            'Authentify and set the session settings.
            If tunnelsInfo IsNot Nothing Then

                'Open the defined tunnels 
                Me.OpenTunnels(tunnelsInfo)

            Else

                'Authenticate the user into the database
                Me.Authentify(authenticationCode)

                'Set the session settings
                Me.SetSessionSettings()

            End If

            'Read the server information
            Me.ReadServerInformation()

            'Read the user information
            'Note: It must be done after the ReadServerInformation to ensure
            'that the user protocol version is available.
            Me.ReadUserInfo()

        Catch ex As Exception

            ' This also clears ServerInfo. User keeps its previous value.
            Me.Disconnect()
            'Rethrow
            Throw

        End Try

    End Sub

    Public Sub Connect(ByVal serverEndPoint As IPEndPoint, _
                       ByVal username As String, _
                       ByVal password As String)
        Me.Connect(serverEndPoint, username, password, Nothing)
    End Sub

    ''' <summary>
    ''' Same sequence as the code overload, using a digest login in place of the code. username and
    ''' password are not used when tunnelsInfo is not Nothing.
    ''' </summary>
    Public Sub Connect(ByVal serverEndPoint As IPEndPoint, _
                       ByVal username As String, _
                       ByVal password As String, _
                       ByVal tunnelsInfo As List(Of BcpTunnelEndPointInfo))

        'Store the informations required to connect with the server
        Me.m_ServerEndPoint = serverEndPoint

        'Instantiate the network client
        Me.m_Client = New TcpClient(serverEndPoint.AddressFamily)
        ' As above, 30 s becomes 30000 ms.
        Me.m_Client.ReceiveTimeout = Me.m_DefaultTimeOut * 1000
        Me.m_Client.SendTimeout = Me.m_DefaultTimeOut * 1000

        Try

            'Connect the client
            Me.m_Client.Connect(Me.m_ServerEndPoint)

            'Retrieve the stream and initialize it
            Me.m_Stream = Me.m_Client.GetStream()
            ' Replaces the receive timeout set above, so the reader waits without limit.
            Me.m_Stream.ReadTimeout = Timeout.Infinite

            'Instantiate and start the message manager
            Me.m_IncomingMessageManager = New BcpIncomingMessageManager(Me.m_Stream)
            Me.m_SequenceNumberGenerator = New BcpSequenceNumberGenerator()

            Me.m_IncomingMessageManager.Start()

        Catch ex As SocketException

            ErrorManager.LogErrorBackgroundOnly(ex)
            Me.m_Client.Close()
            Me.m_Client = Nothing

            'Rethrow
            Throw

        Catch ex As InvalidOperationException

            ErrorManager.LogErrorBackgroundOnly(ex)

            'Rethrow
            Throw

        End Try

        ' An empty non-Nothing list still takes the tunnel branch and sends no login.
        Try
            'Authentify and set the session settings.
            If tunnelsInfo IsNot Nothing Then

                'Open the defined tunnels 
                Me.OpenTunnels(tunnelsInfo)

            Else
                'Authenticate the user into the database
                Me.Authentify(username, password)

                'Set the session settings
                Me.SetSessionSettings()

            End If

            'Read the server information
            Me.ReadServerInformation()

            'Read the user information
            'Note: It must be done after the ReadServerInformation to ensure
            'that the user protocol version is available.
            Me.ReadUserInfo()

        Catch ex As Exception

            Me.Disconnect()
            'Rethrow
            Throw

        End Try

    End Sub

#End Region

#Region "Methods - Connection Control - Private"

    ''' <summary>
    ''' Code login. The reply is judged by its type, not by Execute's return value: any response
    ''' other than DatabaseSuccessResponse counts as a rejection.
    ''' </summary>
    Private Sub Authentify(ByVal authenticationCode As String)

        'Create a transaction and execute it
        Dim transaction As BcpTransaction = Me.CreateTransaction(New AuthenticateRequest(authenticationCode))

        Try

            ' Transaction failures are logged and rethrown unchanged.
            transaction.Execute()

        Catch ex As BcpTransactionException

            ErrorManager.LogErrorBackgroundOnly(ex)

            'Rethrow
            Throw

        End Try

        'Ensure that the transaction, even if it was successful, returned a success response
        If Not TypeOf transaction.ResponseObject Is DatabaseSuccessResponse Then
            Throw New BcpTransactionException("Authentication has been rejected by the server.")
        End If

    End Sub

    ''' <summary>
    ''' Challenge-response login. The server sends a challenge and the client returns
    ''' Base64(MD5(UTF-8 "username:password:challenge")). A server that answers GetChallenge with
    ''' IncompatibleVersion gets the PBKDF2 login instead.
    ''' </summary>
    Private Sub Authentify(ByVal username As String, ByVal password As String)

        Dim getChallengeTransaction As BcpTransaction
        Dim authenticateRequest As AuthenticateDigestRequest
        Dim responseData As GetChallengeSuccessResponse
        Dim tempInfo As String
        Dim challengeBytes() As Byte
        Dim challengeHash() As Byte
        Dim challengeHashString As String

        'Create a transaction to get an authentication challenge from the server
        getChallengeTransaction = Me.CreateTransaction(New GetChallengeRequest)

        ' The IncompatibleVersion clause must stay ahead of the BcpTransactionException clause.
        ' DatabaseTransactionException derives from it, so swapping them would never reach the
        ' fallback.
        Try
            getChallengeTransaction.Execute()

        Catch ex As DatabaseTransactionException When ex.ErrorCode = DatabaseResponseCode.IncompatibleVersion

            ' Try Pbkdf2 authentication
            AuthentifyPbkdf2(username, password)
            ' The PBKDF2 path performs the whole login, so the MD5 steps below are skipped.
            Return

        Catch ex As BcpTransactionException

            ErrorManager.LogErrorBackgroundOnly(ex)

            'We need to rethrow with another exception type to create 
            'a new message (e.g.: IncompatibleVersion issue)
            Throw New BcpTransactionException("Authentication failed.", ex)

        End Try

        'Retrieve the challenge string from the server response
        responseData = CType(getChallengeTransaction.ResponseObject, GetChallengeSuccessResponse)

        'Format the password challenge before using it.
        'PasswordChallenge = User name + ':' + Password + ':' + Challenge
        tempInfo = username + ":" + password + ":" + responseData.Challenge
        ' Example: user "op", password "pw" and challenge "abc" hash the 9 bytes of "op:pw:abc".
        ' MD5 yields 16 bytes, which Base64 turns into 24 characters.
        challengeBytes = System.Text.Encoding.UTF8.GetBytes(tempInfo)

        'The digest is calculated by the following recipe:
        ' - Encode the challenge with the username and password
        ' - Calculate the MD5 sum of the encoded challenge

        'Md5-sum the phrase
        challengeHash = MD5.Create().ComputeHash(challengeBytes)

        'Encode the hashed challenge in Base64
        challengeHashString = Convert.ToBase64String(challengeHash)

        'Prepare a digest request and set its properties
        authenticateRequest = New AuthenticateDigestRequest

        authenticateRequest.Username = username
        authenticateRequest.Digest = challengeHashString

        'Instantiate a new transacation to send the Auth Digest request to the server.
        getChallengeTransaction = Me.CreateTransaction(authenticateRequest)

        ' Only a lost connection is rewrapped. Other exceptions from Execute reach the caller as
        ' thrown.
        Try

            'Execute the Auth Digest Transaction
            getChallengeTransaction.Execute()

        Catch ex As BcpConnectionLostException
            'throw a new BcpTransactionException to hide the reason of the failure.
            Throw New BcpTransactionException("Authentication failed.", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Two PBKDF2 passes using HMAC-SHA256 and the server's Base64 salt. The first runs 4096
    ''' iterations over the password, the second 1000 over Base64(first result) + challenge. Each
    ''' pass takes 32 bytes, so the Base64 digest sent is 44 characters.
    ''' </summary>
    Private Sub AuthentifyPbkdf2(username As String, password As String)

        ' Query the server for a PBKDF2 authentication pattern
        Dim getTokenArgsRequest = New GetChallengeWithSaltRequest
        getTokenArgsRequest.Username = username
        Dim getTokenArgsTransaction As BcpTransaction = CreateTransaction(getTokenArgsRequest)

        Try
            getTokenArgsTransaction.Execute()
        Catch ex As BcpTransactionException
            ErrorManager.LogErrorBackgroundOnly(ex)
            ' Any failure while fetching the salt and challenge surfaces only as "Authentication
            ' failed.", with the original error as the inner exception.
            Throw New BcpTransactionException("Authentication failed.", ex)
        End Try

        ' DirectCast throws InvalidCastException if the reply has another type. The salt must be
        ' valid Base64 or FromBase64String throws FormatException.
        Dim challenge As String = DirectCast(getTokenArgsTransaction.ResponseObject, GetChallengeWithSaltSuccessResponse).Challenge
        Dim salt As String = DirectCast(getTokenArgsTransaction.ResponseObject, GetChallengeWithSaltSuccessResponse).Salt

        ' Compute the password digest
        Dim pbkdf2 As Braretix.Shared.Encryption.Pbkdf2
        Dim passwordDigestBase64 As String
        ' One HMAC instance serves both passes and is disposed at End Using. pbkdf2 is not used
        ' after that point.
        Using SHA256 As New HMACSHA256
            ' Changing 4096, 1000 or 32 changes the digest, so these values have to agree with the
            ' server's computation.
            pbkdf2 = New Braretix.Shared.Encryption.Pbkdf2(SHA256, System.Text.Encoding.UTF8.GetBytes(password), Convert.FromBase64String(salt), 4096)
            Dim passwordDigest() As Byte = pbkdf2.GetBytes(32)

            ' PasswordChallenge = PasswordDigest + Challenge
            ' PasswordChallenge = HMAC_SHA256(PasswordChallenge, Salt, 1000)

            Dim passwordChallenge As String = Convert.ToBase64String(passwordDigest) + challenge
            pbkdf2 = New Braretix.Shared.Encryption.Pbkdf2(SHA256, System.Text.Encoding.UTF8.GetBytes(passwordChallenge), Convert.FromBase64String(salt), 1000)
            passwordDigestBase64 = Convert.ToBase64String(pbkdf2.GetBytes(32))
        End Using

        'Prepare a digest request and set its properties
        Dim authenticateRequest = New AuthenticateDigestRequest
        authenticateRequest.Username = username
        authenticateRequest.Digest = passwordDigestBase64

        'Instantiate a new transacation to send the Auth Digest request to the server.
        getTokenArgsTransaction = Me.CreateTransaction(authenticateRequest)

        Try

            'Execute the Auth Digest Transaction
            getTokenArgsTransaction.Execute()

        Catch ex As BcpConnectionLostException
            'throw a new BcpTransactionException to hide the reason of the failure.
            Throw New BcpTransactionException("Authentication failed.", ex)

        End Try


    End Sub

    ''' <summary>
    ''' Opens the tunnels in list order. Each OpenTunnel request travels over the current
    ''' connection, so each entry is reached from the previous one and list order is hop order.
    ''' After each hop the sequence counter is reset, then that endpoint's credentials and session
    ''' settings are applied.
    ''' </summary>
    Private Sub OpenTunnels(ByVal tunnelsInfo As List(Of BcpTunnelEndPointInfo))

        ' The first session settings go to the directly connected server, before any tunnel
        ' request.
        Me.SetSessionSettings()

        'Prepare a string to contain the endpoint network information which must
        'be contacted to enter the tunnel.
        'The first endpoint is the local machine
        Dim epNetworkInfoHops As String = Me.ServerEndPoint.ToString()
        Dim openTunnelRequest As OpenTunnelRequest
        Dim transaction As BcpTransaction

        'Open the defined tunnels and Authentify the user on the target endpoint,
        'if it is the case (i.e. the authentication code/login and password are set)
        For Each ep In tunnelsInfo

            'Prepare a new tunnel request do be executed on the  current endpoint
            openTunnelRequest = New OpenTunnelRequest()
            openTunnelRequest.IpAddress = ep.Address
            openTunnelRequest.Port = ep.Port
            transaction = Me.CreateTransaction(openTunnelRequest)

            'Open the tunnel to the current endpoint
            Try
                transaction.Execute()
                'Update the string for the endpoint network information.
                epNetworkInfoHops = ep.GetFormatedEndPoint()

            Catch ex As BcpTransactionException

                ErrorManager.LogErrorBackgroundOnly(ex)

                Throw New BcpTransactionException(String.Format("Unable to create tunnel from {0} to {1}.", epNetworkInfoHops, ep.GetFormatedEndPoint()), ex)
            End Try

            'When a tunnel is opened, the protocol restarts a sequence counter
            'on the tunneled connection
            'but the incoming message manager does not reset the expected 
            'message sequence number. Also, we need to verify that opening 
            'a tunnel can not invalidate the current connection.

            'Reset the number of the sequence counter
            Me.m_SequenceNumberGenerator.ResetNumber()

            'Authentify the user on the tunneled connection

            Try
                ' An authentication code wins over a username when both are set. With neither, the
                ' endpoint is used without a login.
                If Not String.IsNullOrEmpty(ep.AuthenticationCode) Then
                    'Authenticate using the authentication code
                    Me.Authentify(ep.AuthenticationCode)

                ElseIf Not String.IsNullOrEmpty(ep.Username) Then
                    ' Authenticate using the username and password
                    Me.Authentify(ep.Username, ep.Password)

                End If

            Catch ex As Exception

                ' Every failure, including a rejected login, is reported with the endpoint that
                ' failed.
                Throw New BcpTransactionException(String.Format("Authentication failed on tunnel endpoint {0}.", ep.GetFormatedEndPoint()), ex)

            End Try

            'Set the session settings
            Try
                Me.SetSessionSettings()
            Catch ex As Exception
                Throw New BcpTransactionException(String.Format("Unable to set the session settings on tunnel endpoint {0}.", ep.GetFormatedEndPoint()))
            End Try

        Next

    End Sub

    ''' <summary>
    ''' ServerInfo is set only when Execute returns True. The cast expects a
    ''' GetServerInfoSuccessResponse.
    ''' </summary>
    Private Sub ReadServerInformation()

        Dim transaction As BcpTransaction

        'Retrieve the server information
        transaction = Me.CreateTransaction()
        transaction.RequestObject = New GetServerInfoRequest()

        If Not transaction.Execute() Then Throw New BcpTransactionException("Unable to retrieve the server information.")
        Me.m_ServerInfo = CType(transaction.ResponseObject, GetServerInfoSuccessResponse)

    End Sub

    ''' <summary>
    ''' Requests big-endian encoding and declares protocol 3.0 and the application name. Runs once
    ''' on a direct login, and when tunneling, once for the first server and once per hop.
    ''' </summary>
    Private Sub SetSessionSettings()

        'Set the session settings
        Dim settings As New SetSessionSettingsRequest()
        settings.BigEndian = True
        settings.ClientName = ApplicationInformation.ApplicationName
        settings.MajorProtocolVersion = ProtocolMajorVersion
        settings.MinorProtocolVersion = ProtocolMinorVersion

        Dim transaction As BcpTransaction = Me.CreateTransaction(settings)
        If Not transaction.Execute() Then Throw New BcpTransactionException("Unable to set the session settings.")

    End Sub

    ''' <summary>
    ''' Retrieve the user information from the current logon info
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadUserInfo()
        ' Leaves User unchanged when there is no connection or no server information.
        If Not Me.Connected OrElse Me.ServerInfo Is Nothing Then
            Return
        End If

        'Check for minimum version
        If New Version(Me.ServerInfo.ProtocolVersion) < New Version(GetUserInfoMinProtocolVersion) Then
            ' Servers below 3.7 get DefaultUser and no request is sent.
            Me.m_User = BcpUser.DefaultUser
            Return
        End If

        Dim request As New GetUserInfoRequest()
        Dim transaction As BcpTransaction = Me.CreateTransaction(request)
        If Not transaction.Execute() Then
            Throw New BcpTransactionException("Unable to retrieve user information.")
        End If

        Dim response As GetUserInfoSuccessResponse = CType(transaction.ResponseObject, GetUserInfoSuccessResponse)
        Me.m_User = New BcpUser(response.Info)

    End Sub

#End Region

#Region "Methods - Disconnection Control - Public"

    ''' <summary>
    ''' Can be called more than once and on a half-built connection, because each member is checked
    ''' for Nothing before being closed and cleared. User is not reset.
    ''' </summary>
    Public Sub Disconnect()

        ' The reader stops before its stream is closed: a read on the closed stream would end the process.
        If Me.m_IncomingMessageManager IsNot Nothing Then
            Me.m_IncomingMessageManager.Stop()
            Me.m_IncomingMessageManager = Nothing
        End If

        If Me.m_Stream IsNot Nothing Then
            Me.m_Stream.Close(Me.m_DefaultTimeOut * 1000)
            Me.m_Stream.Dispose()
            Me.m_Stream = Nothing
        End If

        If Me.m_Client IsNot Nothing Then
            Me.m_Client.Close()
            Me.m_Client = Nothing
        End If

        Me.m_ServerInfo = Nothing

    End Sub

#End Region

#Region "Methods - Transaction Creation"

    ''' <summary>
    ''' The caller must set RequestObject before Execute, as ReadServerInformation does.
    ''' </summary>
    Public Function CreateTransaction() As BcpTransaction
        Return CreateTransaction(Nothing)
    End Function

    Public MustOverride Function CreateTransaction(ByVal requestObject As Object) As BcpTransaction

#End Region

#Region "Methods - Incoming Message Manager Controls"

    ''' <summary>
    ''' Valid only between Connect and Disconnect, while the incoming message manager exists.
    ''' </summary>
    Public Function WaitForMessageResponse(ByVal messageSequenceNumber As Integer, ByVal timeout As Integer) As BcpIncomingMessage
        Return Me.m_IncomingMessageManager.WaitForMessageResponse(messageSequenceNumber, timeout)
    End Function

    Public Sub ReserveIncomingMessageAsTransactionResponse(ByVal messageSequenceNumber As Integer)
        Me.m_IncomingMessageManager.ReserveIncomingMessageAsTransactionResponse(messageSequenceNumber)
    End Sub

#End Region

#Region "Methods - Sequence Manager Controls"

    ''' <summary>
    ''' Valid only after Connect. OpenTunnels resets the counter after each hop, so numbers repeat
    ''' across hops.
    ''' </summary>
    Public Function GetNextSequenceNumber() As Integer
        Return Me.m_SequenceNumberGenerator.GetNextNumber()
    End Function

#End Region

#Region "Methods - Events"

    Private Sub OnIncomingMessageMesagerMessageReceived(ByVal sender As Object, ByVal e As MessageReceivedEventArgs) Handles m_IncomingMessageManager.MessageReceived
        OnMessageReceived(e)
    End Sub

    Private Sub OnMessageReceived(ByVal e As MessageReceivedEventArgs)
        RaiseEvent MessageReceived(Me, e)
    End Sub

    ''' <summary>
    ''' Errors while closing are ignored, even when Disconnect has already cleared the client, so
    ''' ConnectionLost is always raised.
    ''' </summary>
    Private Sub OnIncomingMessageManagerConnectionLost(ByVal sender As Object, ByVal e As EventArgs) Handles m_IncomingMessageManager.ConnectionLost
        Try
            Me.m_Client.Close()
        Catch ex As Exception
            'Ignore
        End Try

        Me.OnConnectionLost(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnConnectionLost(ByVal e As EventArgs)
        ' Subscribers receive a new EventArgs; e is not passed on.
        RaiseEvent ConnectionLost(Me, New EventArgs())
    End Sub

#End Region

End Class
End Namespace
