' Implements the client side of a TCP protocol in which every server operation is one numbered
' BcpTransaction. Each operation builds a transaction with CreateTransaction on the shared stream,
' executes it, and decodes the reply with MessageDecoder or reads it as ASCII text. A connection
' opens in one of two ways. With an authentication code, the steps are socket, Authentify,
' SetContext, then LoadDeviceFromContext. With username and password, they are socket, digest
' challenge-response, then InitializeServerSession. The socket, stream and sequence counter are
' shared by every later call, so an OpenConnection overload must succeed before other members are
' used. Binding and type-change requests return a job handle whose final state is checked through
' JobManager, and failures are raised as TransactionException.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Security.Cryptography
Imports LCADRF32Lib
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.BcpProtocol
Imports Braretix.Network.Data.Roles
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.AX.Protocol.v2

    Partial Public Class CommunicationManager
        Implements IAXCommunicationLayer

#Region " Constants "

        ''' <summary>
        ''' Sequence numbers stay within 7018 to 8087. Connect resets the counter to the minimum,
        ''' and CreateTransaction increments it before each use, so the first transaction after
        ''' connecting carries 7019.
        ''' </summary>
        Private Const MinimumSequenceNumber As Integer = 7018
        Private Const MaximumSequenceNumber As Integer = 8087
        ''' <summary>
        ''' Timeout in seconds. Connect multiplies it by 1000 for the socket's ReceiveTimeout and
        ''' SendTimeout, so 300 becomes 300000 ms.
        ''' </summary>
        Private Const DefaultTimeOut As Integer = 300
        ''' <summary>
        ''' Exact ASCII reply that both Authentify overloads require. Any other text, including "OK"
        ''' in upper case, raises TransactionException.
        ''' </summary>
        Private Const AuthenticationMessage As String = "Ok"

        'Database files constants
        Private Const ExtensionReadErrorMessage As String = "ERR"
        ''' <summary>
        ''' Sent as the transaction parameter when an extension's owner is a device. A LonMark
        ''' object owner sends its own Index instead, and any other owner sends
        ''' ObjectServerExtensionIndex.
        ''' </summary>
        Private Const DeviceExtensionIndex As Integer = 1000
        ''' <summary>
        ''' Parameter used for extensions whose owner is neither a device nor a LonMark object. For
        ''' these, no device is attached to the transaction.
        ''' </summary>
        Private Const ObjectServerExtensionIndex As Integer = 1001

        'FTP files constants
        Private Const FtpErrorMessage As String = "ERR"

        ''' <summary>
        ''' Token in the GetExtensionKeys reply that LoadDatabaseFileList skips instead of turning
        ''' it into a database file.
        ''' </summary>
        Private Const ExtensionKeysEndString As String = "END"

#End Region

#Region " Fields "

        ''' <summary>
        ''' Both Connect overloads assign this before the socket opens, so it holds the last
        ''' attempted endpoint even when connecting failed.
        ''' </summary>
        Private m_ServerEndPoint As IPEndPoint
        ''' <summary>
        ''' Held in seconds and read only when Connect configures the socket, and again in
        ''' Disconnect for the stream close wait. Changing TimeOut while connected leaves the
        ''' current socket timeouts as they are.
        ''' </summary>
        Private m_TimeOut As Integer = DefaultTimeOut

        ''' <summary>
        ''' Nothing before Connect, after a socket failure in Connect, and after Disconnect.
        ''' Connected reports False in all those cases.
        ''' </summary>
        Private WithEvents m_Client As TcpClient
        ''' <summary>
        ''' Passed to every BcpTransaction by CreateTransaction. A transaction created while this is
        ''' Nothing receives a Nothing stream.
        ''' </summary>
        Private WithEvents m_Stream As NetworkStream

        ''' <summary>
        ''' One counter shared by all transactions of this instance. See the sequence constants for
        ''' its range and wrap rule.
        ''' </summary>
        Private m_TransactionSequenceNumber As Integer
        ''' <summary>
        ''' Provides the bytes that SetContext sends, and the network, folder and device names that
        ''' LoadDeviceFromContext uses. The username Connect overload replaces it with a new
        ''' DeviceContext.
        ''' </summary>
        Private m_Context As DeviceContext
        ''' <summary>
        ''' Object server whose Networks collection LoadDeviceFromContext fills with the network,
        ''' folders and device.
        ''' </summary>
        Private m_ObjectServer As AXObjectServer
        ''' <summary>
        ''' Device created at the end of the context's folder path and initialized from the template
        ''' info returned by the server.
        ''' </summary>
        Private m_InitialDevice As AXDevice
        ''' <summary>
        ''' ASCII payload of the code-based Authentify. The username connection path sets it to an
        ''' empty string.
        ''' </summary>
        Private m_AuthenticationCode As String

        ''' <summary>
        ''' Chooses the authType parameter that Authentify sends: 0 for 12-byte headers and 1 for
        ''' 24-byte headers.
        ''' </summary>
        Private m_DefaultHeaderVersion As ProtocolHeaderVersion = ProtocolHeaderVersion.Version24Bytes
        Private m_AllowDeviceHandle As Boolean = True

#End Region

#Region " Properties "

        Public ReadOnly Property ServerEndPoint As IPEndPoint
            Get
                Return m_ServerEndPoint
            End Get
        End Property

        ''' <summary>
        ''' Value in seconds. It only reaches the socket the next time Connect runs.
        ''' </summary>
        Public Property TimeOut As Integer
            Get
                Return m_TimeOut
            End Get
            Set(ByVal value As Integer)
                m_TimeOut = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False when no client exists. Otherwise it returns TcpClient.Connected, which
        ''' reflects the state as of the last socket operation rather than probing the peer.
        ''' </summary>
        Public ReadOnly Property Connected As Boolean
            Get
                If m_Client Is Nothing Then Return False
                Return m_Client.Connected
            End Get
        End Property

        ''' <summary>
        ''' Must be assigned before the code-based OpenConnection, because SetContext and
        ''' LoadDeviceFromContext both read it.
        ''' </summary>
        Public Property Context As DeviceContext
            Get
                Return Me.m_Context
            End Get
            Set(value As DeviceContext)
                Me.m_Context = value
            End Set
        End Property

        ''' <summary>
        ''' Empty after a username/password connection. Otherwise it holds the code passed to the
        ''' code-based OpenConnection.
        ''' </summary>
        Public ReadOnly Property AuthenticationCode As String
            Get
                Return m_AuthenticationCode
            End Get
        End Property

        Public Property DefaultHeaderVersion As ProtocolHeaderVersion
            Get
                Return Me.m_DefaultHeaderVersion
            End Get
            Set(value As ProtocolHeaderVersion)
                Me.m_DefaultHeaderVersion = value
            End Set
        End Property

        Public Property AllowDeviceHandle As Boolean
            Get
                Return Me.m_AllowDeviceHandle
            End Get
            Set(value As Boolean)
                Me.m_AllowDeviceHandle = value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Only stores the object server. No socket exists until an OpenConnection overload calls
        ''' Connect.
        ''' </summary>
        Public Sub New(ByVal objectServer As AXObjectServer)
            m_ObjectServer = objectServer
        End Sub

        ''' <summary>
        ''' Opens the socket, resets the sequence counter, then runs Authentify followed by
        ''' SetContext, so the context is sent on the session that was just authenticated.
        ''' Exceptions from those two calls propagate without closing the socket here.
        ''' </summary>
        Private Sub Connect(ByVal serverEndPoint As IPEndPoint, ByVal connectionCode As String)
            Me.m_ServerEndPoint = serverEndPoint
            Me.m_AuthenticationCode = connectionCode

            ' The client is created for the endpoint's own address family, so both IPv4 and IPv6
            ' endpoints can be used.
            Me.m_Client = New TcpClient(m_ServerEndPoint.AddressFamily)
            ' TimeOut is held in seconds and TcpClient expects milliseconds. For example, the
            ' default 300 becomes 300000.
            Me.m_Client.ReceiveTimeout = Me.m_TimeOut * 1000
            Me.m_Client.SendTimeout = Me.m_TimeOut * 1000

            Try
                Me.m_Client.Connect(m_ServerEndPoint)
                Me.m_Stream = Me.m_Client.GetStream()

            Catch ex As SocketException
                ' On a socket failure the client is closed and set to Nothing, so Connected
                ' reports False. The original exception is then rethrown unchanged.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Me.m_Client.Close()
                Me.m_Client = Nothing
                Throw
            Catch ex As InvalidOperationException
                ' An InvalidOperationException is only logged and rethrown. The client field keeps
                ' its instance.
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' Resetting the counter here makes every fresh connection number its transactions from
            ' 7019 upward.
            Me.m_TransactionSequenceNumber = MinimumSequenceNumber
            Me.Authentify()
            Me.SetContext()
        End Sub

        ''' <summary>
        ''' Uses the same socket setup as the code-based overload. It replaces the context with an
        ''' empty DeviceContext, clears the authentication code, and authenticates by digest.
        ''' SetContext is not called on this path.
        ''' </summary>
        Private Sub Connect(ByVal serverEndPoint As IPEndPoint, ByVal username As String, ByVal password As String)
            Me.m_ServerEndPoint = serverEndPoint
            Me.m_Context = New DeviceContext()
            Me.m_AuthenticationCode = String.Empty

            Me.m_Client = New TcpClient(m_ServerEndPoint.AddressFamily)
            Me.m_Client.ReceiveTimeout = Me.m_TimeOut * 1000
            Me.m_Client.SendTimeout = Me.m_TimeOut * 1000

            Try
                Me.m_Client.Connect(m_ServerEndPoint)
                Me.m_Stream = Me.m_Client.GetStream()

            Catch ex As SocketException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Me.m_Client.Close()
                Me.m_Client = Nothing
                Throw
            Catch ex As InvalidOperationException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

            ' Counter reset before the first transaction of the digest exchange, exactly as in the
            ' code-based overload.
            Me.m_TransactionSequenceNumber = MinimumSequenceNumber
            Me.Authentify(username, password)
        End Sub

        ''' <summary>
        ''' Sends the stored authentication code as ASCII bytes. The command parameter announces the
        ''' header version chosen by DefaultHeaderVersion, and the reply must equal "Ok".
        ''' </summary>
        Private Sub Authentify()
            Dim authType As Integer
            Dim data() As Byte

            data = System.Text.ASCIIEncoding.ASCII.GetBytes(Me.m_AuthenticationCode)

            ' Only the two known header versions set authType. Any other enum value leaves it at
            ' its default of 0.
            Select Case Me.m_DefaultHeaderVersion
                Case ProtocolHeaderVersion.Version12Bytes
                    authType = 0

                Case ProtocolHeaderVersion.Version24Bytes
                    authType = 1

            End Select

            ' Uses the byte-array overload with no device, so the transaction targets the server
            ' itself.
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.Authenticate, authType, data, Nothing)

            'The first authentication is always execute with 12 bytes header version because no remote date of the server is known.
            transaction.DataToSend.HeaderVersion = ProtocolHeaderVersion.Version12Bytes

            Try
                ' A TransactionException is logged and rethrown as "Authentication failed.", with
                ' the original kept as the inner exception.
                transaction.Execute()

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Authentication failed.", ex)
            End Try

            ' The reply is decoded as ASCII and compared exactly, so trailing bytes such as a null
            ' terminator also cause a failure.
            Dim response As String = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

            If response <> AuthenticationMessage Then
                Throw New TransactionException("Authentication failed. Bad response received from the server.")
            End If
        End Sub

        ''' <summary>
        ''' Digest login. It fetches a challenge string, hashes "username:password:challenge" as
        ''' UTF-8 bytes with MD5, Base64-encodes the hash, and sends the username and hash separated
        ''' by ChrW(12). The reply must be "Ok".
        ''' </summary>
        Private Sub Authentify(ByVal username As String, ByVal password As String)
            Dim data() As Byte
            Dim transaction As BcpTransaction
            Dim challenge As String
            Dim concat As String
            Dim hash As Byte()
            Dim response As String
            Dim hashBase64 As String

            ' Challenge request with parameter 0 and no data or device. It is the first
            ' transaction on the new connection.
            transaction = Me.CreateTransaction(TransactionCommand.GetAuthenticationChallenge, 0, Nothing)

            'The first authentication is always execute with 12 bytes header version because no remote date of the server is known.
            transaction.DataToSend.HeaderVersion = ProtocolHeaderVersion.Version12Bytes

            Try
                transaction.Execute()
                ' Decoded inside the Try, so a failed challenge fetch surfaces as "Unable to
                ' connect to the server." rather than as an authentication error.
                challenge = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Unable to connect to the server.", ex)
            End Try

            ' For example, username "u", password "p" and challenge "c" produce the string
            ' "u:p:c", which is then hashed as UTF-8 bytes.
            concat = username & ":" & password & ":" & challenge
            data = System.Text.Encoding.UTF8.GetBytes(concat)

            Using md5 As MD5 = System.Security.Cryptography.MD5.Create()
                hash = md5.ComputeHash(data)
            End Using

            ' An MD5 hash is always 16 bytes, so this Base64 string is always 24 characters long
            ' and ends with "==".
            hashBase64 = System.Convert.ToBase64String(hash)

            ' ChrW(12) is the field separator used throughout this protocol, here between the user
            ' name and the hash.
            response = username & ChrW(12) & hashBase64

            data = System.Text.ASCIIEncoding.ASCII.GetBytes(response)
            ' Unlike the challenge request, this transaction does not override the header version.
            transaction = Me.CreateTransaction(TransactionCommand.AuthenticateDigest, 0, data, Nothing)

            Try
                transaction.Execute()

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Authentication failed.", ex)
            End Try

            ' The digest reply is held to the same exact "Ok" rule as the code-based login.
            response = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

            If response <> AuthenticationMessage Then
                Throw New TransactionException("Authentication failed. Bad response received from the server.")
            End If
        End Sub

        ''' <summary>
        ''' Sends the device context bytes so the server can bind this session to the context
        ''' object. The ASCII reply is then inspected by prefix.
        ''' </summary>
        Private Sub SetContext()
            Dim contextBytes() As Byte = Me.m_Context.GetContextBytes()

            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.SetPluginContext, 0, contextBytes, Nothing)

            Try
                transaction.Execute()

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Error while setting the wizard context.", ex)
            End Try

            ' The reply is parsed as text rather than decoded as a message, because only its
            ' leading keyword matters below.
            Dim response As String = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

            'Some legacy versions of the AX server do not return an error if the maximum number of connections has been reached.
            'So the error extensions must be checked.
            Select Case True

                ' Select Case True takes the first matching prefix. "OK" and any unrecognized
                ' reply both return normally. Only the two ERROR_ prefixes raise
                ' WizardStartupException.
                Case response.StartsWith("OK")

                Case response.StartsWith("ERROR_MAX_CLIENTS")
                    Throw New WizardStartupException("The maximum number of connections to BCS server has been reached.")

                Case response.StartsWith("ERROR_PLUGIN_INSTANCE")
                    ' The message names the server address so the user can tell which host already
                    ' runs an instance.
                    Throw New WizardStartupException("A wizard instance for this object is already running on " & Me.m_ServerEndPoint.Address.ToString() & ".")

                Case Else


            End Select
        End Sub

        ''' <summary>
        ''' Called only after a username/password connection. It sends the session version command
        ''' with parameter 207 and no data, and any failure propagates unwrapped.
        ''' </summary>
        Private Sub InitializeServerSession()
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.SetVersionBcpSession, 207, Nothing)

            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Closes the stream first, then the client, and sets both fields to Nothing so Connected
        ''' becomes False. Each part is skipped when it is already Nothing, so repeated calls do
        ''' nothing more.
        ''' </summary>
        Public Sub Disconnect()
            If m_Stream IsNot Nothing Then
                ' NetworkStream.Close with a timeout in milliseconds waits up to that long for
                ' pending data to be sent before closing.
                m_Stream.Close(m_TimeOut * 1000)
                m_Stream.Dispose()
                m_Stream = Nothing
            End If

            If Me.m_Client IsNot Nothing Then
                Me.m_Client.Close()
                Me.m_Client = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Create a BCSP transaction.
        ''' </summary>
        ''' <returns>The BcpTransaction instance.</returns>
        Public Function CreateTransaction(ByVal command As TransactionCommand, ByVal parameter As Integer, ByVal data() As Byte, ByVal device As AXDevice) As BcpTransaction
            ' The counter is incremented and then wrapped. For example, 8087 becomes 8088, which
            ' exceeds the maximum and is reset to 7018, so numbers run from 7019 to 8087 and then
            ' continue from 7018.
            Dim transaction As BcpTransaction

            Me.m_TransactionSequenceNumber += 1

            If Me.m_TransactionSequenceNumber > MaximumSequenceNumber Then
                Me.m_TransactionSequenceNumber = MinimumSequenceNumber
            End If

            ' The transaction receives the current stream and sequence number. Command, data,
            ' parameter and device are filled in afterwards.
            transaction = New BcpTransaction(Me.m_TransactionSequenceNumber, Me.m_Stream)

            transaction.DataToSend.Command = command
            transaction.DataToSend.Data = data
            transaction.DataToSend.Parameter = parameter
            transaction.Device = device

            Return transaction
        End Function

        ''' <summary>
        ''' Sends the string as ASCII bytes. Encoding.GetBytes throws ArgumentNullException for a
        ''' Nothing string.
        ''' </summary>
        Public Function CreateTransaction(ByVal command As TransactionCommand, ByVal parameter As Integer, ByVal data As String, ByVal device As AXDevice) As BcpTransaction
            Dim dataBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
            Return Me.CreateTransaction(command, parameter, dataBytes, device)
        End Function

        ''' <summary>
        ''' Packs the integer into two big-endian bytes. For example, 1000 becomes {3, 232}. Values
        ''' outside 0 to 65535 make CByte overflow and throw OverflowException.
        ''' </summary>
        Public Function CreateTransaction(ByVal command As TransactionCommand, ByVal parameter As Integer, ByVal data As Integer, ByVal device As AXDevice) As BcpTransaction
            Dim dataBytes As Byte() = New Byte(1) {}

            dataBytes(0) = CByte(data >> 8)
            dataBytes(1) = CByte(data And 255)

            Return Me.CreateTransaction(command, parameter, dataBytes, device)
        End Function

        ''' <summary>
        ''' Sends no data. CType(Nothing, Byte()) selects the byte-array overload, because a bare
        ''' Nothing would match several overloads.
        ''' </summary>
        Public Function CreateTransaction(ByVal command As TransactionCommand, ByVal parameter As Integer, ByVal device As AXDevice) As BcpTransaction
            Return Me.CreateTransaction(command, parameter, CType(Nothing, Byte()), device)
        End Function

        ''' <summary>
        ''' Builds the local object tree described by the context: a network, then one nested folder
        ''' per path segment, then the initial device. It then fetches the device description from
        ''' the server and initializes the device from its template.
        ''' </summary>
        Private Sub LoadDeviceFromContext()
            'Create a new network object
            m_ObjectServer.Networks.Add(New AXNetwork(m_ObjectServer))
            ' The network is addressed as item 0 both here and when it is used as the root
            ' container below.
            m_ObjectServer.Networks.Item(0).Name = Me.m_Context.NetworkName

            'Create the device folders and the device
            Dim container As IDeviceFolderContainer
            Dim decoder As MessageDecoder
            Dim folders() As String = New String() {}

            If Not String.IsNullOrEmpty(Me.m_Context.DeviceFolderPath) Then
                ' For example, "A/B" yields folders A and B: A is added under the network, B under
                ' A, and the device under B. An empty or Nothing path puts the device directly
                ' under the network.
                folders = Me.m_Context.DeviceFolderPath.Split(New Char() {"/"c})
            End If

            container = m_ObjectServer.Networks(0)

            For Each strFolder As String In folders
                Dim folder As New AXDeviceFolder(container)
                folder.Name = strFolder
                container.DeviceFolders.FastAdd(folder)
                ' Each new folder becomes the parent of the next segment, which produces the
                ' nesting.
                container = folder
            Next

            ' The deepest container must also implement IDeviceContainer. Otherwise CType throws
            ' InvalidCastException.
            m_InitialDevice = New AXDevice(CType(container, IDeviceContainer))
            m_InitialDevice.Name = Me.Context.DeviceName
            CType(container, IDeviceContainer).Devices.FastAdd(m_InitialDevice)

            'Retrieve naming policy of the current device
            Dim transaction As BcpTransaction = DirectCast(m_ObjectServer.CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetDevice, 0, Nothing)
            transaction.Execute()

            Dim device As New TemplateDeviceInfo()

            decoder = New MessageDecoder()
            ' The reply is decoded into a TemplateDeviceInfo whose ProgramId decides whether a
            ' template still has to be read.
            decoder.Decode(device, transaction.ReceivedData.Data)

            ' A template is read through DeviceTemplateManager only when no XML template is
            ' registered for the program id. In either case the device is then initialized from
            ' the decoded info.
            If Not LonXmlDeviceTemplateManager.IsTemplateExistsForProgramId(New ProgramIdInfo(device.ProgramId)) Then
                'Load the template for the initial device.
                Dim dcg As New DeviceTemplateManager(m_ObjectServer)
                dcg.ReadTemplateForContextDevice(device)
            End If

            'Initialize the initial device
            Me.m_InitialDevice.InitializeFromTemplate(device)
        End Sub

#End Region

#Region " Interfaces Implementations "

#Region " IAXCommunicationLayer "

        ''' <summary>
        ''' LoadDeviceFromContext runs after Connect because it needs the authenticated session and
        ''' the context that Connect has already sent.
        ''' </summary>
        Private Sub OpenConnection(ByVal serverEndPoint As System.Net.IPEndPoint, ByVal authenticationCode As String) Implements IAXCommunicationLayer.OpenConnection
            Connect(serverEndPoint, authenticationCode)
            LoadDeviceFromContext()
        End Sub

        Private Sub OpenConnection(ByVal serverEndPoint As System.Net.IPEndPoint, ByVal authenticationCode As String, ByVal tunnelsInfo As List(Of Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo)) Implements IAXCommunicationLayer.OpenConnection
            ' Any list that is not Nothing is rejected, including an empty one. Only Nothing falls
            ' through to the plain overload.
            If tunnelsInfo IsNot Nothing Then Throw New NotSupportedException("The current server does not support tunneling.")
            OpenConnection(serverEndPoint, authenticationCode)
        End Sub

        ''' <summary>
        ''' Returns at once if already connected, so a call with another endpoint or other
        ''' credentials keeps the existing session. If Connect fails, Disconnect removes the partly
        ''' opened socket before the exception is rethrown.
        ''' </summary>
        Private Sub OpenConnection(ByVal serverEndPoint As System.Net.IPEndPoint, ByVal username As String, ByVal password As String) Implements IAXCommunicationLayer.OpenConnection
            If Connected Then Return

            Try
                Connect(serverEndPoint, username, password)
            Catch
                Disconnect()
                Throw
            End Try
            ' Connect has already stored the same endpoint. This assignment repeats it after a
            ' successful connect.
            Me.m_ServerEndPoint = serverEndPoint

            ' Runs outside the Try above, so a failure here propagates without the Disconnect
            ' cleanup.
            InitializeServerSession()
        End Sub

        ''' <summary>
        ''' Always throws, whatever tunnelsInfo holds, including Nothing.
        ''' </summary>
        Private Sub OpenConnection(ByVal serverEndPoint As System.Net.IPEndPoint, ByVal username As String, ByVal password As String, ByVal tunnelsInfo As List(Of Braretix.Network.Data.BcpProtocol.BcpTunnelEndPointInfo)) Implements IAXCommunicationLayer.OpenConnection
            Throw New NotSupportedException("The current server does not support tunneling.")
        End Sub

        Private Sub CloseConnection() Implements IAXCommunicationLayer.CloseConnection
            Disconnect()
        End Sub

        Private Function IsConnected() As Boolean Implements IAXCommunicationLayer.IsConnected
            Return Connected
        End Function

        Public Event ConnectionLost(sender As Object, e As EventArgs) Implements IAXCommunicationLayer.ConnectionLost

        ''' <summary>
        ''' Builds a MessageGetNetworkTree whose Include text lists the DescriptionAttribute text of
        ''' each single flag set in options, separated by ChrW(12). The message is sent and the raw
        ''' ASCII reply is returned.
        ''' </summary>
        Public Function GetNetworkTree(ByVal startPointHandle As String, ByVal options As NetworkTreeBuildOptions) As String Implements IAXCommunicationLayer.GetNetworkTree
            Dim messageGetNetworkTree As New MessageGetNetworkTree()
            Dim i As Integer
            Dim transaction As BcpTransaction
            Dim encoder As MessageEncoder

            'Analyse the chosen option and set it into the message
            messageGetNetworkTree.AcceptLocalDevice = 0
            messageGetNetworkTree.TreeRoot = 2
            messageGetNetworkTree.StartPointHandle = startPointHandle
            messageGetNetworkTree.Include = String.Empty

            ' Tests the single-bit values 1, 2, 4 and so on up to 512. The next value, 1024, fails
            ' the loop condition, so flags at 1024 or above are never included.
            i = 1
            Do While i < 1023
                Dim buildOption As NetworkTreeBuildOptions

                ' Masking options with one bit gives either None or exactly that flag, and the
                ' flag's name is then used to look up its field.
                buildOption = CType(options And i, NetworkTreeBuildOptions)

                If buildOption <> NetworkTreeBuildOptions.None Then
                    Dim attributes As Object() = GetType(NetworkTreeBuildOptions).GetField(buildOption.ToString()).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)

                    ' Flags without a DescriptionAttribute are left out of Include without any
                    ' error.
                    If attributes.Length > 0 Then
                        Dim description As DescriptionAttribute = DirectCast(attributes(0), DescriptionAttribute)

                        messageGetNetworkTree.Include &= description.Description
                        messageGetNetworkTree.Include &= ChrW(12)
                    End If
                End If

                i <<= 1
            Loop

            ' Removes the trailing separator. For example, flags described "X" and "Z" give "X",
            ' ChrW(12), "Z".
            messageGetNetworkTree.Include = messageGetNetworkTree.Include.Trim(ChrW(12))

            encoder = New MessageEncoder()
            encoder.Encode(messageGetNetworkTree)
            transaction = Me.CreateTransaction(TransactionCommand.GetNetworkTree, 0, encoder.Data, Nothing)
            transaction.Execute()

            ' The tree is returned as the server's ASCII text, without parsing.
            Return System.Text.Encoding.ASCII.GetString(transaction.ReceivedData.Data)
        End Function

        ''' <summary>
        ''' Both paths send the element's BcsName as ASCII with the element's device, and both
        ''' replies decode as MessageGetCpRawValue. The only difference is the command chosen by
        ''' forceReadFromDevice.
        ''' </summary>
        Private Function ReadConfigurationPropertyElementValue(ByVal element As AXConfigurationPropertyElement, ByVal forceReadFromDevice As Boolean) As Byte() Implements IAXCommunicationLayer.ReadConfigurationPropertyElementValue
            Dim decoder As MessageDecoder
            Dim message As MessageGetCpRawValue
            Dim transaction As BcpTransaction

            decoder = New MessageDecoder()

            If forceReadFromDevice Then
                'Read the value from the device
                transaction = Me.CreateTransaction(TransactionCommand.ForceGetValueRaw, 0, element.BcsName, CType(element.Device, AXDevice))
            Else
                'Read the value from the server
                transaction = Me.CreateTransaction(TransactionCommand.GetValueRaw, 0, element.BcsName, CType(element.Device, AXDevice))
            End If

            transaction.Execute()

            message = New MessageGetCpRawValue()
            decoder.Decode(message, transaction.ReceivedData.Data)

            Return message.RawValue
        End Function

        ''' <summary>
        ''' Sends one transaction per element, in list order. A duplicate element makes
        ''' Dictionary.Add throw ArgumentException after its second read has already been sent.
        ''' </summary>
        Private Function ReadConfigurationPropertyElementsValue(ByVal elements As List(Of AXConfigurationPropertyElement), ByVal forceReadFromDevice As Boolean) As Dictionary(Of AXConfigurationPropertyElement, Byte()) Implements IAXCommunicationLayer.ReadConfigurationPropertyElementsValue
            'Fill a dictionary
            Dim dico As New Dictionary(Of AXConfigurationPropertyElement, Byte())

            For Each element As AXConfigurationPropertyElement In elements
                dico.Add(element, DirectCast(Me, IAXCommunicationLayer).ReadConfigurationPropertyElementValue(element, forceReadFromDevice))
            Next

            Return dico
        End Function

        ''' <summary>
        ''' The raw value comes from the root field node, sized to the element's Length. The payload
        ''' is the ASCII BcsName, then ChrW(12), then the raw bytes.
        ''' </summary>
        Private Sub WriteConfigurationPropertyElementValue(ByVal element As AXConfigurationPropertyElement) Implements IAXCommunicationLayer.WriteConfigurationPropertyElementValue
            Dim value() As Byte = CType(element, ConfigurationPropertyElement).RootFieldNode.GetRawValueOfSize(CType(element, ConfigurationPropertyElement).Length)

            'Write the value from the device
            If value Is Nothing Then
                ' A Nothing value is sent as a single zero byte, so the payload always carries at
                ' least one value byte.
                value = New Byte(0) {}
                value(0) = 0
            End If

            Dim nameBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(element.BcsName & ChrW(12))
            ' VB array bounds are inclusive. For example, name "cp1" with value {5, 6} gives 4
            ' name bytes plus 2 value bytes: c, p, 1, 12, 5, 6.
            Dim data(nameBytes.Length + value.Length - 1) As Byte

            Array.Copy(nameBytes, data, nameBytes.Length)
            Array.Copy(value, 0, data, nameBytes.Length, value.Length)

            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.SetRawValue, 0, data, DirectCast(element.Device, AXDevice))
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Sends one SetRawValue per element. An exception stops the loop, and elements earlier in
        ''' the list stay written.
        ''' </summary>
        Private Sub WriteConfigurationPropertyElementsValue(ByVal elements As List(Of AXConfigurationPropertyElement)) Implements IAXCommunicationLayer.WriteConfigurationPropertyElementsValue
            For Each element As AXConfigurationPropertyElement In elements
                DirectCast(Me, IAXCommunicationLayer).WriteConfigurationPropertyElementValue(element)
            Next
        End Sub

        ''' <summary>
        ''' Sends a single GetRefreshCPs request, with 1000 packed as two bytes, and decodes every
        ''' configuration property value of the device. Consecutive entries with the same name,
        ''' parent type and Select are treated as successive elements of one property.
        ''' </summary>
        Private Sub RefreshDeviceConfigurationProperties(ByVal device As AXDevice) Implements IAXCommunicationLayer.RefreshDeviceConfigurationProperties
            Dim transaction As BcpTransaction
            Dim cp As AXConfigurationProperty
            Dim decoder As MessageDecoder
            Dim multipleCpRefresh As MessageMultipleCpRefresh

            'Execute tha transaction
            transaction = Me.CreateTransaction(TransactionCommand.GetRefreshCPs, 0, 1000, device)
            transaction.Execute()

            'Decode the message.
            decoder = New MessageDecoder()
            multipleCpRefresh = New MessageMultipleCpRefresh()
            decoder.Decode(multipleCpRefresh, transaction.ReceivedData.Data)

            'Parse all configuration property
            cp = Nothing

            Dim lastCpName As String = String.Empty
            Dim lastCpParentType As ConfigurationPropertyParentType
            Dim lastParentIndex As Integer
            Dim elementIndex As Integer

            ' For example, entries (X, NV, 3), (X, NV, 3), (Y, NV, 3) set elements 0 and 1 of X,
            ' and then Y starts again at element 0.
            For Each singleCPRefresh As MessageSingleCpRefresh In multipleCpRefresh.ConfigurationProperties

                'Check if the current CP is the same as the last CP analyzed.
                If lastCpName = singleCPRefresh.FormatName And lastCpParentType = singleCPRefresh.ParentType And lastParentIndex = singleCPRefresh.Select Then
                    elementIndex += 1
                    ' When the parent lookup failed, cp is Nothing, so later elements of that
                    ' property are skipped without further log entries.
                    If cp IsNot Nothing Then DirectCast(cp.Elements(elementIndex), AXConfigurationPropertyElement).FastSetRawValue(singleCPRefresh.RawValue)
                Else

                    elementIndex = 0
                    cp = Nothing

                    Select Case singleCPRefresh.ParentType

                        Case ConfigurationPropertyParentType.LonMarkObject
                            'Configuration property of a LonMarkObject
                            If device.LonMarkObjects.Count > singleCPRefresh.Select Then
                                Dim lmObject As AXLonMarkObject = DirectCast(device.LonMarkObjects.Item(singleCPRefresh.Select), AXLonMarkObject)
                                cp = DirectCast(lmObject.ConfigurationProperties(singleCPRefresh.FormatName), AXConfigurationProperty)
                            Else
                                ErrorManager.LogMessage("LonMarkObject at index " & singleCPRefresh.Select & " not found.", "Error when refreshing AX configuration properties.", MessageSeverity.Critical)
                            End If

                        Case ConfigurationPropertyParentType.NetworkVariable
                            'Configuration property of a network variable
                            If device.AllNetworkVariables.ContainsKey(singleCPRefresh.Select) Then
                                Dim netVar As AXNetworkVariable = device.AllNetworkVariables.Item(singleCPRefresh.Select)
                                cp = DirectCast(netVar.ConfigurationProperties(singleCPRefresh.FormatName), AXConfigurationProperty)
                            Else
                                ErrorManager.LogMessage("Network Variable at index " & singleCPRefresh.Select & " not found.", "Error when refreshing AX configuration properties.", MessageSeverity.Critical)
                            End If

                        ' Node-level properties leave cp as Nothing, so the not-found message
                        ' below is logged for them.
                        Case ConfigurationPropertyParentType.Node
                            'Nothing to do

                    End Select

                    If cp IsNot Nothing Then
                        DirectCast(cp.Elements(elementIndex), AXConfigurationPropertyElement).FastSetRawValue(singleCPRefresh.RawValue)
                    Else
                        ' Lookup failures are logged and not thrown, so the remaining entries are
                        ' still applied.
                        ErrorManager.LogMessage("The configuration property """ & singleCPRefresh.FormatName & """ not found.", "Error when refreshing AX configuration properties.", MessageSeverity.Critical)
                    End If

                    ' Stores the key that decides whether the next entry continues this property.
                    lastCpName = singleCPRefresh.FormatName
                    lastCpParentType = singleCPRefresh.ParentType
                    lastParentIndex = singleCPRefresh.Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Uses the same GetValueRaw command as the configuration property read, sending the
        ''' variable's BcsName, but decodes the reply as MessageGetNvValue.
        ''' </summary>
        Private Function GetNetworkVariableValue(ByVal variable As AXNetworkVariable) As Byte() Implements IAXCommunicationLayer.GetNetworkVariableValue
            Dim transaction As BcpTransaction
            Dim decoder As MessageDecoder
            Dim response As MessageGetNvValue

            'Execute tha transaction
            transaction = Me.CreateTransaction(TransactionCommand.GetValueRaw, 0, variable.BcsName, CType(variable.Device, AXDevice))
            transaction.Execute()

            'Decode the message.
            decoder = New MessageDecoder()
            response = New MessageGetNvValue()
            decoder.Decode(response, transaction.ReceivedData.Data)

            Return response.RawValue
        End Function

        ''' <summary>
        ''' The payload layout matches configuration property writes: ASCII BcsName, ChrW(12), then
        ''' the raw value, with a Nothing value sent as one zero byte.
        ''' </summary>
        Private Sub SetNetworkVariableValue(ByVal variable As AXNetworkVariable, ByVal rawValue() As Byte) Implements IAXCommunicationLayer.SetNetworkVariableValue
            Dim transaction As BcpTransaction

            'Write the value from the device
            If rawValue Is Nothing Then
                rawValue = New Byte(0) {}
                rawValue(0) = 0
            End If

            Dim nameBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(variable.BcsName & ChrW(12))
            Dim data(nameBytes.Length + rawValue.Length - 1) As Byte

            Array.Copy(nameBytes, data, nameBytes.Length)
            Array.Copy(rawValue, 0, data, nameBytes.Length, rawValue.Length)

            transaction = Me.CreateTransaction(TransactionCommand.SetRawValue, 0, data, CType(variable.Device, AXDevice))
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Sends a space-separated request text and then waits for the resulting server job. The
        ''' fields are: variable index, BcsName of the first element of the type property, scope,
        ''' type, type index, size, and three scale values.
        ''' </summary>
        Private Sub ChangeNetworkVariableType(ByVal variable As AXNetworkVariable, ByVal newType As TypeFormatInfo) Implements IAXCommunicationLayer.ChangeNetworkVariableType
            Dim data As New StringBuilder()

            'Set the request data.
            data.Append(variable.Index & " ")
            data.Append(CType(variable.NvTypeConfigurationProperty.Elements(0), AXConfigurationPropertyElement).BcsName & " ")
            data.Append(CType(newType.Scope, Integer) & " ")
            data.Append(CType(newType.TypeRootNode.NodeInfo.Type, Integer) & " ")
            data.Append(newType.TypeRootNode.NodeInfo.TypeIndex & " ")
            data.Append(newType.TypeRootNode.NodeInfo.Size & " ")

            'Handle the float scale if needed.
            If TypeOf (newType.TypeRootNode) Is ScalarTreeNode Then
                Dim sNode As ScalarTreeNode = DirectCast(newType.TypeRootNode, ScalarTreeNode)

                data.Append(sNode.Scale.ScaleA & " ")
                data.Append(sNode.Scale.ScaleB & " ")
                data.Append(sNode.Scale.ScaleC)
            Else
                'No scale for this type
                data.Append("1 ")
                data.Append("0 ")
                data.Append("0")
            End If

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.ChangeNvType, 0, data.ToString(), CType(variable.Device, AXDevice))
            transaction.Execute()

            'Monitor the job
            Dim decoder As New MessageDecoder()
            Dim message As New MessageGetJobHandle()
            decoder.Decode(message, transaction.ReceivedData.Data)

            ' JobManager requires a LonObjectServer, so CType throws if the variable's object
            ' server is of another kind.
            Dim manager As New JobManager(CType(variable.ObjectServer, LonObjectServer), message.JobHandle)

            ' Only the four listed failure states throw. Any other state returned by GetJobState
            ' is treated as success.
            Select Case manager.GetJobState()
                Case AxJobState.Canceled
                    Throw New TransactionException("The change type job was canceled on the server.")

                Case AxJobState.Failed
                    Throw New TransactionException("The change type job has failed on the server.")

                Case AxJobState.NotFound
                    Throw New TransactionException("The change type job was not found on the server.")

                Case AxJobState.Timeout
                    Throw New TransactionException("The change type job has timed out.")
            End Select
        End Sub

        ''' <summary>
        ''' Reads the variable's property value with GetNvProperty, using parameter 1 and the index
        ''' packed as two big-endian bytes. It then reads the scope, type index and program id from
        ''' the variable's type configuration property.
        ''' </summary>
        Private Function GetNetworkVariableInfo(ByVal variable As AXNetworkVariable) As NetworkVariableInfo Implements IAXCommunicationLayer.GetNetworkVariableInfo
            'Get the property value from the server.
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.GetNvProperty, 1, variable.Index, CType(variable.Device, AXDevice))
            transaction.Execute()

            'Decode the result
            Dim decoder As New MessageDecoder()
            Dim message As New MessageGetNvProperty()
            decoder.Decode(message, transaction.ReceivedData.Data)

            Dim nvProperty As Integer = message.PropertyValue

            'Read the parameters from the device
            variable.NvTypeConfigurationProperty.Refresh()

            ' The fields are looked up by name. Item("type_scope") and the next two lines depend
            ' on those exact field names existing in the property's tree.
            Dim scope As FileScope = CType(CType(variable.NvTypeConfigurationProperty.RootFieldNode.Nodes.Item("type_scope").Value, Integer), FileScope)
            Dim typeIndex As Integer = CInt(variable.NvTypeConfigurationProperty.RootFieldNode.Nodes.Item("type_index").Value)
            Dim progId As New ProgramIdInfo(CStr(variable.NvTypeConfigurationProperty.RootFieldNode.Nodes.Item("type_program_ID").Value))

            Return New NetworkVariableInfo(New TypeFormatInfo(typeIndex, scope, progId, TypeTreeSource.NetworkVariable), nvProperty)
        End Function

        ''' <summary>
        ''' Returns the variable's hubs. The request and reply handling match
        ''' GetNetworkVariableTargetList, except for the command.
        ''' </summary>
        Private Function GetNetworkVariableHubList(ByVal variable As AXNetworkVariable, ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection Implements IAXCommunicationLayer.GetNetworkVariableHubList
            Dim decoder As New MessageDecoder()
            Dim hubs As New MessageGetNvLinks()

            'Get the nv info from the server.
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.GetNvHubs, 0, variable.BcsName, CType(variable.Device, AXDevice))

            transaction.Execute()
            decoder.Decode(hubs, transaction.ReceivedData.Data)

            ' Conversion depends on the variable's network being a LonNetwork.
            ' allowDuplicateSubnetNodeId is passed through unchanged.
            Return MessageGetNvLinks.ToNetworkVariableLinkCollection(CType(variable.Network, LonNetwork), hubs, allowDuplicateSubnetNodeId)
        End Function

        ''' <summary>
        ''' Same flow as the hub list, but with GetNvTargets.
        ''' </summary>
        Private Function GetNetworkVariableTargetList(ByVal variable As AXNetworkVariable, ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection Implements IAXCommunicationLayer.GetNetworkVariableTargetList
            Dim decoder As New MessageDecoder()
            Dim targets As New MessageGetNvLinks()

            'Get the nv info from the server.
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.GetNvTargets, 0, variable.BcsName, CType(variable.Device, AXDevice))

            transaction.Execute()
            decoder.Decode(targets, transaction.ReceivedData.Data)

            Return MessageGetNvLinks.ToNetworkVariableLinkCollection(CType(variable.Network, LonNetwork), targets, allowDuplicateSubnetNodeId)
        End Function

        ''' <summary>
        ''' Splits the actions into additions and removals. All additions go out in one
        ''' CreateBinding request before all removals go out in one RemoveBinding request. An empty
        ''' collection returns before any request, and other action types are ignored.
        ''' </summary>
        Private Sub ModifyNetworkVariableBindings(ByVal actions As ICollection(Of Braretix.Network.Data.Lon.NetworkVariableBindingAction)) Implements IAXCommunicationLayer.ModifyNetworkVariableBindings
            If actions.Count = 0 Then Return

            Dim bindings As New List(Of AddNetworkVariableBindingAction)
            Dim unbindings As New List(Of RemoveNetworkVariableBindingAction)

            For Each action As NetworkVariableBindingAction In actions
                If TypeOf (action) Is AddNetworkVariableBindingAction Then
                    'Add binding
                    bindings.Add(CType(action, AddNetworkVariableBindingAction))

                ElseIf TypeOf (action) Is RemoveNetworkVariableBindingAction Then
                    'Remove binding
                    unbindings.Add(CType(action, RemoveNetworkVariableBindingAction))
                End If
            Next

            If bindings.Count > 0 Then BindNetworkVariables(bindings)
            If unbindings.Count > 0 Then UnbindNetworkVariables(unbindings)
        End Sub

        Private Sub BindNetworkVariables(ByVal actions As ICollection(Of AddNetworkVariableBindingAction))
            Dim message As New MessageCreateBinding()
            Dim objectServer As AXObjectServer = Nothing

            For Each action As AddNetworkVariableBindingAction In actions
                Dim bindingInfo As New MessageCreateBindingInfo()

                ' Overwritten on every action, so the object server of the last action is the one
                ' passed to the job monitor.
                objectServer = CType(action.SourceIdentifier.Device.ObjectServer, AXObjectServer)

                bindingInfo.m_SourceDeviceHandle = CType(action.SourceIdentifier.Device, AXDevice).Handle
                bindingInfo.m_SourceNvIndex = action.SourceIdentifier.NetworkVariableIndex

                bindingInfo.m_DestinationDeviceHandle = CType(action.DestinationIdentifier.Device, AXDevice).Handle
                bindingInfo.m_DestinationNvIndex = action.DestinationIdentifier.NetworkVariableIndex

                ' Only binding creation carries a service type. Removal messages send just the two
                ' handle and index pairs.
                bindingInfo.m_ServiceType = action.Parameters.ServiceType

                message.m_Bindings.Add(bindingInfo)
            Next

            ExecuteBindingCommand(objectServer, TransactionCommand.CreateBinding, message)
        End Sub

        Private Sub UnbindNetworkVariables(ByVal actions As ICollection(Of RemoveNetworkVariableBindingAction))
            Dim message As New MessageRemoveBinding()
            Dim objectServer As AXObjectServer = Nothing

            For Each action As RemoveNetworkVariableBindingAction In actions
                Dim bindingInfo As New MessageRemoveBindingInfo()

                objectServer = CType(action.SourceIdentifier.Device.ObjectServer, AXObjectServer)

                bindingInfo.m_SourceDeviceHandle = CType(action.SourceIdentifier.Device, AXDevice).Handle
                bindingInfo.m_SourceNvIndex = action.SourceIdentifier.NetworkVariableIndex

                bindingInfo.m_DestinationDeviceHandle = CType(action.DestinationIdentifier.Device, AXDevice).Handle
                bindingInfo.m_DestinationNvIndex = action.DestinationIdentifier.NetworkVariableIndex

                message.m_Bindings.Add(bindingInfo)
            Next

            ExecuteBindingCommand(objectServer, TransactionCommand.RemoveBinding, message)
        End Sub

        ''' <summary>
        ''' Encodes the message, sends it with no device, decodes the job handle from the reply, and
        ''' raises TransactionException for any failed final job state.
        ''' </summary>
        Private Sub ExecuteBindingCommand(ByVal objectServer As AXObjectServer, ByVal command As TransactionCommand, ByVal message As Object)
            Dim encoder As New MessageEncoder()
            Dim decoder As MessageDecoder
            Dim txAction As String

            'Set the parameters
            encoder.Encode(message)

            'Execute tha transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(command, 0, encoder.Data, CType(Nothing, AXDevice))

            ' The verb "create" or "remove" is used in every error text of this method.
            txAction = CStr(IIf(command = TransactionCommand.CreateBinding, "create", "remove"))

            Try
                transaction.Execute()

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                ' Capitalizes the first letter, producing for example "Create binding failed.",
                ' with the original exception kept as the inner exception.
                Throw New TransactionException(String.Format("{0} binding failed.", Char.ToUpper(txAction(0)) & txAction.Substring(1)), ex)
            End Try

            decoder = New MessageDecoder()

            'Get the job handle.
            Dim job As New MessageGetJobHandle()
            decoder.Decode(job, transaction.ReceivedData.Data)

            'Monitor the job
            Dim manager As New JobManager(objectServer, job.JobHandle)

            ' As with type changes, only Canceled, Failed, NotFound and Timeout throw. Every other
            ' state counts as success.
            Select Case manager.GetJobState()
                Case AxJobState.Canceled
                    Throw New TransactionException(String.Format("The {0} binding job was canceled on the server.", txAction))

                Case AxJobState.Failed
                    Throw New TransactionException(String.Format("The {0} binding job has failed on the server.", txAction))

                Case AxJobState.NotFound
                    Throw New TransactionException(String.Format("The {0} binding job was not found on the server.", txAction))

                Case AxJobState.Timeout
                    Throw New TransactionException(String.Format("The {0} binding job has timed out.", txAction))
            End Select
        End Sub

        ''' <summary>
        ''' Sends GetDeviceState with no data and reads only the first byte of the reply.
        ''' </summary>
        Private Function GetDeviceState(ByVal device As AXDevice) As DeviceState Implements IAXCommunicationLayer.GetDeviceState
            Dim state As DeviceState

            'Execute the transaction and get the device state returned in the response..
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.GetDeviceState, 0, device)
            transaction.Execute()

            ' An empty reply leaves state at the enum's default value of zero instead of raising
            ' an error.
            If transaction.ReceivedData.DataLength > 0 Then state = CType(transaction.ReceivedData.Data(0), DeviceState)

            Return state
        End Function

        ''' <summary>
        ''' Converts the explicit message to a request, sends it to the device, and wraps the
        ''' reply's code and data in a new ExplicitMessage of type Read.
        ''' </summary>
        Private Function SendDeviceMessage(ByVal device As AXDevice, ByVal message As ExplicitMessage) As ExplicitMessage Implements IAXCommunicationLayer.SendDeviceMessage
            Dim encoder As New MessageEncoder()
            Dim decoder As New MessageDecoder()
            Dim response As New MessageExplicitMsgResponse()

            'Encode the message
            Dim sendMessage As MessageExplicitMsgRequest = MessageExplicitMsgRequest.FromExplicitMessage(message)
            encoder.Encode(sendMessage)

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.SendExplicitMessage, 0, encoder.Data, device)
            transaction.Execute()

            decoder.Decode(response, transaction.ReceivedData.Data)

            Return New ExplicitMessage(ExplicitMessageType.Read, CType(response.MessageCode, ExplicitMessageCode), response.Data)
        End Function

        ''' <summary>
        ''' Sends nothing to the server here. It only constructs the monitor for the given tag name
        ''' and code.
        ''' </summary>
        Private Function CreateMessageTagMonitor(ByVal device As AXDevice, ByVal messageTagName As String, ByVal messageCode As Integer) As MessageTagMonitor Implements IAXCommunicationLayer.CreateMessageTagMonitor
            Return New BcpMessageTagMonitor(device, messageTagName, messageCode)
        End Function

        Private Sub CommissionDevice(ByVal device As AXDevice, ByVal neuronId As String, ByVal programId As ProgramIdInfo) Implements IAXCommunicationLayer.CommissionDevice
            Throw New NotSupportedException("The current server does not support device commissionning.")
        End Sub

        ''' <summary>
        ''' The payload is "programmatic|display" in ASCII. A "|" inside either name is not escaped.
        ''' </summary>
        Private Sub RenameSlot(ByVal device As AXDevice, ByVal programmaticName As String, ByVal displayName As String) Implements IAXCommunicationLayer.RenameSlot
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.ChangeSlotDisplayName, 0, programmaticName & "|" & displayName, device)
            transaction.Execute()
        End Sub

        Private Sub RenameNetworkVariableSlot(ByVal networkVariable As AXNetworkVariable, ByVal displayName As String) Implements IAXCommunicationLayer.RenameNetworkVariableSlot
            ' Renames the variable's slot through the interface method, using the variable's
            ' device and programmatic name.
            DirectCast(Me, IAXCommunicationLayer).RenameSlot(DirectCast(networkVariable.Device, AXDevice), networkVariable.ProgrammaticName, displayName)
        End Sub


        ''' <summary>
        ''' Reads the device template with DeviceTemplateManager. Configuration properties are
        ''' refreshed only when the template came from disk. A TransactionException is rethrown with
        ''' a message that ends in "The error was: " and carries the original as inner exception.
        ''' </summary>
        Private Sub LoadDeviceContentsFromServer(ByVal device As AXDevice) Implements IAXCommunicationLayer.LoadDeviceContentsFromServer
            Try
                Dim dcg As New DeviceTemplateManager(CType(device.ObjectServer, AXObjectServer))
                dcg.ReadTemplateForDevice(device)

                If dcg.LoadedFromDisk Then
                    device.RefreshConfigurationProperties()
                End If

            Catch ex As TransactionException
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw New TransactionException("Cannot retreive LonMark objects. The error was: ", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Concatenates extension values 1, 2 and 3. Value 1 must exist, while values 2 and 3 add
        ''' nothing when the server answers ERR. For example, 5 bytes, then ERR, then 3 bytes give
        ''' an 8-byte result.
        ''' </summary>
        Private Function ReadDatabaseFile(ByVal databaseFile As AXDatabaseFile) As Byte() Implements IAXCommunicationLayer.ReadDatabaseFile
            Dim strtype As Byte()
            Dim value As Byte()

            'Read the first value of the extension
            strtype = New Byte() {}
            value = Me.GetDatabaseFileValue(databaseFile, 1, True)

            ' Grows the array by the new value's length and copies the value to the end. An empty
            ' value leaves the array unchanged.
            ReDim Preserve strtype(strtype.Length + value.Length - 1)
            Array.Copy(value, 0, strtype, strtype.Length - value.Length, value.Length)

            'Read the second value of the extension if it exists
            'The second value contains a parameter description string
            value = Me.GetDatabaseFileValue(databaseFile, 2, False)

            ReDim Preserve strtype(strtype.Length + value.Length - 1)
            Array.Copy(value, 0, strtype, strtype.Length - value.Length, value.Length)

            'Read the third value of the extension if it exists
            'The third value contains an array of labels (in XML format)
            value = Me.GetDatabaseFileValue(databaseFile, 3, False)

            ReDim Preserve strtype(strtype.Length + value.Length - 1)
            Array.Copy(value, 0, strtype, strtype.Length - value.Length, value.Length)

            Return strtype
        End Function

        ''' <summary>
        ''' Builds the key "name", ChrW(12), index, ChrW(12), and picks the parent index and device
        ''' from the owner type. It then reads one value of the extension.
        ''' </summary>
        Private Function GetDatabaseFileValue(ByVal databaseFile As AXDatabaseFile, ByVal valueIndex As Integer, ByVal throwOnError As Boolean) As Byte()
            Dim parent As AXDevice
            Dim parentIndex As Integer
            Dim fileKey As String
            Dim data As String

            'Create the transaction
            fileKey = databaseFile.Name & ChrW(12) & CStr(valueIndex) & ChrW(12)

            If TypeOf (databaseFile.Owner) Is AXDevice Then
                parentIndex = DeviceExtensionIndex
                parent = DirectCast(databaseFile.Owner, AXDevice)
            ElseIf TypeOf (databaseFile.Owner) Is AXLonMarkObject Then
                parentIndex = DirectCast(databaseFile.Owner, AXLonMarkObject).Index
                parent = CType(CType(databaseFile.Owner, AXLonMarkObject).Device, AXDevice)
            Else
                parentIndex = ObjectServerExtensionIndex
                parent = Nothing
            End If

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.ReadExtension, parentIndex, fileKey, parent)
            transaction.Execute()

            'Analyse the response
            'ERR response if an error occured and the database file was not retrieved successfully.
            'Valid response as individual string (array of string)
            If transaction.ReceivedData.Data.Length = 3 Then

                data = ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

                If throwOnError AndAlso data = ExtensionReadErrorMessage Then
                    Throw New TransactionException("Unable to read the value " & valueIndex & " of the extension """ & databaseFile.Name & """ for the parent index " & parentIndex)
                ElseIf data = ExtensionReadErrorMessage Then
                    ' A non-required value that the server reports as ERR is returned as an empty
                    ' array, so callers can append it without checks.
                    transaction.ReceivedData.Data = New Byte() {}
                End If
            End If

            Return transaction.ReceivedData.Data
        End Function

        ''' <summary>
        ''' Empty or Nothing data writes an empty value 1. Otherwise only value 1 is written.
        ''' </summary>
        Private Sub WriteDatabaseFile(ByVal databaseFile As AXDatabaseFile, ByVal data() As Byte) Implements IAXCommunicationLayer.WriteDatabaseFile
            If data Is Nothing OrElse data.Length = 0 Then
                'Delete the extension
                Me.WriteDatabaseFileValue(databaseFile, 1, New Byte() {})
            Else
                'Write the first value
                'Remaining values are ignored and not destroyed.
                Me.WriteDatabaseFileValue(databaseFile, 1, data)
            End If
        End Sub

        ''' <summary>
        ''' Payload is the ASCII key followed by the value bytes. For example, name "cfg", index 1
        ''' and value {9} give c, f, g, 12, 1, 12, 9, which is 7 bytes.
        ''' </summary>
        Private Sub WriteDatabaseFileValue(ByVal databaseFile As AXDatabaseFile, ByVal valueIndex As Integer, ByVal value As Byte())
            Dim parent As AXDevice
            Dim parentIndex As Integer
            Dim fileKey As String
            Dim keyBytes As Byte()
            Dim data As Byte()
            Dim startOffset As Integer

            'Create the transaction
            If value Is Nothing Then value = New Byte() {}

            fileKey = databaseFile.Name & ChrW(12) & CStr(valueIndex) & ChrW(12)
            keyBytes = ASCIIEncoding.ASCII.GetBytes(fileKey)
            startOffset = keyBytes.Length

            ReDim Preserve keyBytes(keyBytes.Length + value.Length - 1)
            Array.Copy(value, 0, keyBytes, startOffset, value.Length)
            data = keyBytes

            If TypeOf (databaseFile.Owner) Is AXDevice Then
                parentIndex = DeviceExtensionIndex
                parent = DirectCast(databaseFile.Owner, AXDevice)
            ElseIf TypeOf (databaseFile.Owner) Is AXLonMarkObject Then
                parentIndex = DirectCast(databaseFile.Owner, AXLonMarkObject).Index
                parent = CType(CType(databaseFile.Owner, AXLonMarkObject).Device, AXDevice)
            Else
                parentIndex = ObjectServerExtensionIndex
                parent = Nothing
            End If

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.WriteExtension, parentIndex, data, parent)
            transaction.Execute()
        End Sub

        ''' <summary>
        ''' Fetches the owner's extension names, split on ChrW(12), and adds each as an
        ''' AXDatabaseFile. The END token is skipped. An empty reply splits into one empty key,
        ''' which becomes a file with an empty name.
        ''' </summary>
        Private Sub LoadDatabaseFileList(ByVal owner As IDatabaseFileContainer) Implements IAXCommunicationLayer.LoadDatabaseFileList
            Dim parentIndex As Integer
            Dim parent As AXDevice
            Dim data As String
            Dim extensionKeys() As String
            Dim file As AXDatabaseFile

            If TypeOf (owner) Is AXDevice Then
                parentIndex = DeviceExtensionIndex
                parent = DirectCast(owner, AXDevice)
            ElseIf TypeOf (owner) Is AXLonMarkObject Then
                parentIndex = DirectCast(owner, AXLonMarkObject).Index
                parent = CType(CType(owner, AXLonMarkObject).Device, AXDevice)
            Else
                parentIndex = ObjectServerExtensionIndex
                parent = Nothing
            End If

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.GetExtensionKeys, parentIndex, parent)
            transaction.Execute()

            'Analyse the response
            'Valid response as individual string (array of string)
            data = ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)
            extensionKeys = data.Split(ChrW(12))

            For Each key As String In extensionKeys
                If key = ExtensionKeysEndString Then Continue For

                file = New AXDatabaseFile(owner, key)
                owner.DatabaseFiles.FastAdd(file)
            Next
        End Sub

        ''' <summary>
        ''' Removes the extension on the server first and only then from the local collection, so a
        ''' server failure leaves the local list unchanged.
        ''' </summary>
        Private Sub RemoveDatabaseFile(ByVal owner As IDatabaseFileContainer, ByVal filename As String) Implements IAXCommunicationLayer.RemoveDatabaseFile
            Dim parentIndex As Integer
            Dim parent As AXDevice
            Dim file As AXDatabaseFile

            If TypeOf (owner) Is AXDevice Then
                parentIndex = DeviceExtensionIndex
                parent = DirectCast(owner, AXDevice)
            ElseIf TypeOf (owner) Is AXLonMarkObject Then
                parentIndex = DirectCast(owner, AXLonMarkObject).Index
                parent = CType(CType(owner, AXLonMarkObject).Device, AXDevice)
            Else
                parentIndex = ObjectServerExtensionIndex
                parent = Nothing
            End If

            'Execute the transaction
            Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.RemoveExtension, parentIndex, filename, parent)
            transaction.Execute()

            file = DirectCast(owner.DatabaseFiles.Item(filename), AXDatabaseFile)

            ' If the collection returns no file for that name, only the server-side removal takes
            ' place.
            If file IsNot Nothing Then
                owner.DatabaseFiles.Remove(file)
            End If
        End Sub

        ''' <summary>
        ''' Reports no size limit for database files.
        ''' </summary>
        Private Function GetMaximumDatabaseFileSize() As Integer Implements IAXCommunicationLayer.GetMaximumDatabaseFileSize
            Return Integer.MaxValue
        End Function

        ''' <summary>
        ''' Sends the data in blocks of up to 8192 bytes, each tagged with its file position. For
        ''' example, 20000 bytes go out as 8192, 8192 and then 3616. Exactly 16384 bytes go out as
        ''' two blocks, because the third computed size is 0.
        ''' </summary>
        Private Sub WriteFtpDataToDevice(ByVal device As AXDevice, ByVal transfer As FileTransfer) Implements IAXCommunicationLayer.WriteFtpDataToDevice
            If transfer Is Nothing OrElse transfer.DataLength = 0 Then Exit Sub

            Dim encoder As New MessageEncoder()
            Dim executeLoop As Boolean = True
            Dim dataOffset As Integer
            Dim ftpPosition As Integer = transfer.StartPosition
            Dim bytesTransfered As Integer = Math.Min(transfer.DataLength, 8192)
            Dim i As Integer = 1

            'Setup the ftp information
            Dim ftpInfo As New MessageFtpInfo()

            ftpInfo.FileIndex = transfer.FileIndex
            ftpInfo.HostTimeOut = transfer.HostTimeOut
            ftpInfo.RetryCount = transfer.RetryCount
            ftpInfo.RxTimeOut = transfer.RxTimeOut
            ftpInfo.TxTimeOut = transfer.TxTimeOut

            'Loop until all the blocks have been transfered.
            'Read the data by block of 8k.
            'The last block as a size lesser than 8k.
            While executeLoop
                'Setup the ftp information
                ftpInfo.StartPosition = ftpPosition
                ftpInfo.BufferLength = bytesTransfered
                ' The message's data array is resized to the current block length, so the last,
                ' shorter block is encoded without leftover bytes.
                Array.Resize(ftpInfo.Data, bytesTransfered)
                Array.Copy(transfer.Data, dataOffset, ftpInfo.Data, 0, bytesTransfered)

                'Increment the offests
                dataOffset += bytesTransfered
                ftpPosition += bytesTransfered

                encoder.Encode(ftpInfo)

                'Write the 8k block
                Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.FtpWrite, 0, encoder.Data, device)
                transaction.Execute()

                'Get the size of the last data block.
                'Continue the loop if the last block has been transfered.
                bytesTransfered = Math.Min(transfer.DataLength - (8192 * i), 8192)

                If bytesTransfered <= 0 Then executeLoop = False

                ' Each block's reply is checked after the next size is computed. An ERR reply
                ' throws even on the last block.
                If transaction.ReceivedData.DataLength = 3 Then
                    Dim result As String = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

                    If result = FtpErrorMessage Then
                        Throw New TransactionException("Unable to write the FTP file index " & transfer.FileIndex & " of the device.")
                    End If
                End If

                i += 1
            End While
        End Sub

        ''' <summary>
        ''' Requests blocks of up to 8192 bytes and copies each reply into transfer.Data at the
        ''' running offset. Offset and file position advance by the bytes actually received, while
        ''' the next request size is computed from transfer.DataLength and the block count.
        ''' </summary>
        Private Sub ReadFtpDataFromDevice(ByVal device As AXDevice, ByVal transfer As FileTransfer) Implements IAXCommunicationLayer.ReadFtpDataFromDevice
            If transfer Is Nothing OrElse transfer.ReadBufferLength = 0 Then Exit Sub

            Dim encoder As New MessageEncoder()
            Dim executeLoop As Boolean = True
            Dim dataOffset As Integer
            Dim ftpPosition As Integer = transfer.StartPosition
            Dim bytesTransfered As Integer = Math.Min(transfer.ReadBufferLength, 8192)
            Dim i As Integer = 1

            ' The destination is sized to ReadBufferLength up front. A reply that would run past
            ' its end makes Array.Copy throw ArgumentException.
            Array.Resize(transfer.Data, transfer.ReadBufferLength)

            'Set the ftp information

            Dim ftpInfo As New MessageFtpInfo()

            ftpInfo.FileIndex = transfer.FileIndex
            ftpInfo.HostTimeOut = transfer.HostTimeOut
            ftpInfo.RetryCount = transfer.RetryCount
            ftpInfo.RxTimeOut = transfer.RxTimeOut
            ftpInfo.TxTimeOut = transfer.TxTimeOut

            'Loop until all the blocks have been transfered.
            'Read the data by block of 8k.
            'The last block as a size lesser than 8k.
            While executeLoop
                'Setup the ftp information
                ftpInfo.StartPosition = ftpPosition
                ftpInfo.BufferLength = bytesTransfered
                encoder.Encode(ftpInfo)

                'Read the 8k block
                Dim transaction As BcpTransaction = Me.CreateTransaction(TransactionCommand.FtpRead, 0, encoder.Data, device)
                transaction.Execute()

                'Copy the data read into the transfer object.
                Array.Copy(transaction.ReceivedData.Data, 0, transfer.Data, dataOffset, transaction.ReceivedData.Data.Length)
                dataOffset += transaction.ReceivedData.Data.Length
                ftpPosition += transaction.ReceivedData.Data.Length

                'Get the size of the last data block.
                'Continue the loop if the last block has been transfered.
                bytesTransfered = Math.Min(transfer.DataLength - (8192 * i), 8192)

                If bytesTransfered <= 0 Then executeLoop = False

                ' A 3-byte ERR reply has already been copied into the buffer before this check
                ' throws.
                If transaction.ReceivedData.DataLength = 3 Then
                    Dim result As String = System.Text.ASCIIEncoding.ASCII.GetString(transaction.ReceivedData.Data)

                    If result = FtpErrorMessage Then
                        Throw New TransactionException("Unable to read the FTP file index " & transfer.FileIndex & " of the device.")
                    End If
                End If

                i += 1
            End While
        End Sub

        ''' <summary>
        ''' Fixed answer table for this server type. Any feature not listed returns False.
        ''' </summary>
        Private Function IsServerFeatureSupported(ByVal feature As ServerFeature) As Boolean Implements IAXCommunicationLayer.IsServerFeatureSupported
            Select Case feature
                Case ServerFeature.NetworkVariableChangeName
                    Return True

                Case ServerFeature.ConfigurationPropertyChangeFormat
                    Return False

                Case ServerFeature.NetworkVariableChangeFormat
                    Return False

                Case ServerFeature.NetworkVariableChangeType
                    Return True

                Case ServerFeature.NetworkVariableChangeNonStandardType
                    Return False

                Case ServerFeature.NetworkVariableChangeTypeOffline
                    Return False

                Case ServerFeature.Transactions
                    Return False

                Case ServerFeature.MultipleThreadOperations
                    'According to the AX programming guide, the customer code should serialize all calls to the AX core.
                    'But assigning this property to True would permit to detect multithreading bugs on the server side.
                    Return True

                Case Else
                    Return False

            End Select
        End Function

        ''' <summary>
        ''' Custom properties are reported as unsupported, and both accessors below always throw
        ''' NotSupportedException.
        ''' </summary>
        Private Function IsCustomPropertiesSupported() As Boolean Implements IAXCommunicationLayer.IsCustomPropertiesSupported
            Return False
        End Function

        Private Function GetCustomPropertyValue(ByVal device As AXDevice, ByVal name As String) As String Implements IAXCommunicationLayer.GetCustomPropertyValue
            Throw New NotSupportedException
        End Function

        Private Sub SetCustomPropertyValue(ByVal device As AXDevice, ByVal name As String, ByVal value As String) Implements IAXCommunicationLayer.SetCustomPropertyValue
            Throw New NotSupportedException
        End Sub

#End Region

#Region " IConnection "

        ''' <summary>
        ''' Returns BcpUser.DefaultUser without contacting the server.
        ''' </summary>
        Public Function GetUserInfo() As BcpUser Implements IConnection.GetUserInfo
            'AX Server do not support the users management, so return a default user instance with the less privileges.
            Return BcpUser.DefaultUser
        End Function

#End Region

#End Region

    End Class

End Namespace
