' Stand-in for a BCP server (a Niagara AX station or gateway), which can't be had here: answers the BCP v3
' frames the client writes (24-byte header: sequence number, total length, request flag; then the payload:
' service class, service, members encoded by 028's BcpEncoder) for the Database services the client opens a
' session with: session settings, challenge and digest authentication, server and user info, network tree,
' node info, station file list, read, write and delete; and the BACnet ReadProperty and WriteProperty field bus services. Other
' field bus services are answered ServiceNotImplemented.
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml.Linq
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus
Imports Braretix.Shared.Tools

Public Class BcpStandInServer

    Private Const HeaderSize As Integer = 24
    Private Const ProtocolVersion As String = "3.7"
    Private Const ReadPropertyService As Integer = 12
    Private Const WritePropertyService As Integer = 15

    Private ReadOnly m_Station As BcpStation
    Private ReadOnly m_Listener As TcpListener

    Public Sub New(station As BcpStation, port As Integer)
        m_Station = station
        m_Listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    ''' <summary>Accepts clients until the process ends, one thread per connection.</summary>
    Public Sub Run()
        m_Listener.Start()
        Do
            Dim client As TcpClient = m_Listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ''' <summary>The state of one client connection.</summary>
    Private Class Session
        Public Challenge As String
        Public UserName As String
    End Class

    Private Sub Serve(client As TcpClient)
        Dim session As New Session
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                ServeMessages(session, stream)
            Catch ex As Exception
                ' A request the stand-in cannot read ends that connection only.
                Console.Error.WriteLine("Connection closed: " & ex.Message)
            End Try
        End Using
    End Sub

    Private Sub ServeMessages(session As Session, stream As NetworkStream)
        Do
            Dim header As Byte() = ReadExactly(stream, HeaderSize)
            If header Is Nothing Then Return
            Dim sequenceNumber As Integer = BinaryConverter.ToInt32(header, 0, Endianness.BigEndian)
            Dim length As Integer = BinaryConverter.ToInt32(header, 4, Endianness.BigEndian)
            Dim payload As Byte() = ReadExactly(stream, length - HeaderSize)
            If payload Is Nothing Then Return

            Dim response As Byte() = Answer(session, payload)
            Dim frame(HeaderSize + response.Length - 1) As Byte
            BinaryConverter.PutBytes(sequenceNumber, frame, 0, Endianness.BigEndian)
            BinaryConverter.PutBytes(frame.Length, frame, 4, Endianness.BigEndian)
            BinaryConverter.PutBytes(CInt(TransactionType.Response), frame, 8, Endianness.BigEndian)
            Array.Copy(response, 0, frame, HeaderSize, response.Length)
            stream.Write(frame, 0, frame.Length)
        Loop
    End Sub

    Private Shared Function ReadExactly(stream As NetworkStream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim read As Integer
            Try
                read = stream.Read(buffer, done, count - done)
            Catch ex As IO.IOException
                Return Nothing
            End Try
            If read = 0 Then Return Nothing
            done += read
        End While
        Return buffer
    End Function

    ''' <summary>Payload of the response: service class, service, then the encoded response object.</summary>
    Private Function Answer(session As Session, payload As Byte()) As Byte()
        Dim serviceClass As BcpServiceClass = CType(BinaryConverter.ToInt32(payload, 0, Endianness.BigEndian), BcpServiceClass)
        Dim service As Integer = BinaryConverter.ToInt32(payload, 4, Endianness.BigEndian)
        Dim members(payload.Length - 9) As Byte
        Array.Copy(payload, 8, members, 0, members.Length)

        If serviceClass = BcpServiceClass.FieldBus AndAlso session.UserName IsNot Nothing Then
            Dim fieldBusService As Integer = BinaryConverter.ToInt32(payload, 12, Endianness.BigEndian)
            Dim fieldBusMembers(payload.Length - 17) As Byte
            Array.Copy(payload, 16, fieldBusMembers, 0, fieldBusMembers.Length)
            If fieldBusService = ReadPropertyService Then Return AnswerReadProperty(Decode(Of ReadPropertyRequest)(fieldBusMembers))
            If fieldBusService = WritePropertyService AndAlso Users(session).CanWrite Then Return AnswerWriteProperty(Decode(Of WritePropertyRequest)(fieldBusMembers))
        End If

        Dim response As Object
        If serviceClass <> BcpServiceClass.Database Then
            response = New DatabaseErrorResponse With {.ResponseCode = DatabaseResponseCode.ServiceNotImplemented}
        Else
            response = AnswerDatabase(session, CType(service, DatabaseServiceType), members)
        End If

        Dim encoded As Byte() = New ResponseEncoder().EncodeObject(response)
        Dim result(encoded.Length + 7) As Byte
        BinaryConverter.PutBytes(CInt(BcpServiceClass.Database), result, 0, Endianness.BigEndian)
        BinaryConverter.PutBytes(service, result, 4, Endianness.BigEndian)
        Array.Copy(encoded, 0, result, 8, encoded.Length)
        Return result
    End Function

    ''' <summary>
    ''' ReadProperty: the value the station file holds for the device (bnet, mac), object and property,
    ''' as ASN.1 bytes; a missing device, object or property is answered with a BACnet error.
    ''' </summary>
    Private Function AnswerReadProperty(request As ReadPropertyRequest) As Byte()
        Dim device As XElement = FindDevice(request.NetworkNumber, request.MacAddress)
        Dim objectProperties As IEnumerable(Of XElement) = If(device Is Nothing, Enumerable.Empty(Of XElement)(), device.Elements("Prop").Where(Function(x) CInt(x.Attribute("object")) = CInt(request.ObjectType) AndAlso CInt(x.Attribute("instance")) = request.ObjectInstance))
        Dim value As XElement = objectProperties.FirstOrDefault(Function(x) CInt(x.Attribute("id")) = CInt(request.PropertyIdentifier) AndAlso If(CType(x.Attribute("index"), Integer?), -1) = request.PropertyArrayIndex)

        Dim pdu As PduType
        Dim response As Object
        If value Is Nothing Then
            pdu = PduType.Error
            response = New FieldBusErrorResponse With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
                .ErrorClass = If(device Is Nothing, ErrorClass.Device, If(objectProperties.Any(), ErrorClass.Property, ErrorClass.Object)),
                .ErrorCode = If(device Is Nothing, ErrorCode.UnknownDevice, If(objectProperties.Any(), ErrorCode.UnknownProperty, ErrorCode.UnknownObject))}
        Else
            Dim hex As String = CStr(value.Attribute("value"))
            Dim bytes(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
            Next
            pdu = PduType.ComplexAck
            response = New ReadPropertySuccessResponse With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
                .ObjectType = request.ObjectType, .ObjectInstance = request.ObjectInstance,
                .PropertyIdentifier = CInt(request.PropertyIdentifier), .PropertyArrayIndex = request.PropertyArrayIndex,
                .PropertyValue = bytes}
        End If

        Return FieldBusAnswer(pdu, ReadPropertyService, response)
    End Function

    ''' <summary>
    ''' WriteProperty: keeps the written ASN.1 bytes as the property's value (a new Prop on an object the device
    ''' has); a missing device or object is answered with a BACnet error.
    ''' </summary>
    Private Function AnswerWriteProperty(request As WritePropertyRequest) As Byte()
        Dim device As XElement = FindDevice(request.NetworkNumber, request.MacAddress)
        Dim objectProperties As List(Of XElement) = If(device Is Nothing, New List(Of XElement), device.Elements("Prop").Where(Function(x) CInt(x.Attribute("object")) = CInt(request.ObjectType) AndAlso CInt(x.Attribute("instance")) = request.ObjectInstance).ToList())
        If objectProperties.Count = 0 Then
            Return FieldBusAnswer(PduType.Error, WritePropertyService, New FieldBusErrorResponse With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
                .ErrorClass = If(device Is Nothing, ErrorClass.Device, ErrorClass.Object),
                .ErrorCode = If(device Is Nothing, ErrorCode.UnknownDevice, ErrorCode.UnknownObject)})
        End If

        ' Read with the plain decoder, the ASN.1-encoded value stays the bytes the client wrote.
        Dim hex As String = BitConverter.ToString(CType(request.PropertyValue, Byte())).Replace("-", "")
        SyncLock m_Station
            Dim value As XElement = objectProperties.FirstOrDefault(Function(x) CInt(x.Attribute("id")) = CInt(request.PropertyIdentifier) AndAlso If(CType(x.Attribute("index"), Integer?), -1) = request.PropertyArrayIndex)
            If value Is Nothing Then
                value = New XElement("Prop", New XAttribute("object", CInt(request.ObjectType)), New XAttribute("instance", request.ObjectInstance), New XAttribute("id", CInt(request.PropertyIdentifier)))
                If request.PropertyArrayIndex <> -1 Then value.Add(New XAttribute("index", request.PropertyArrayIndex))
                device.Add(value)
            End If
            value.SetAttributeValue("value", hex)
        End SyncLock
        Return FieldBusAnswer(PduType.SimpleAck, WritePropertyService, New FieldBusSuccessResponse With {.NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress})
    End Function

    ''' <summary>The station device a field bus request addresses: its BACnet network number and MAC address.</summary>
    Private Function FindDevice(networkNumber As Integer, macAddress As Byte()) As XElement
        Dim mac As String = BitConverter.ToString(If(macAddress, New Byte() {})).Replace("-", "")
        Return m_Station.Tree.Descendants("Dev").FirstOrDefault(Function(x) CStr(x.Attribute("bnet")) = CStr(networkNumber) AndAlso String.Equals(CStr(x.Attribute("mac")), mac, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Payload of a field bus response: service class, 0, PDU type, service, then the encoded object.</summary>
    Private Shared Function FieldBusAnswer(pdu As PduType, service As Integer, response As Object) As Byte()
        Dim encoded As Byte() = New ResponseEncoder().EncodeObject(response)
        Dim result(encoded.Length + 15) As Byte
        BinaryConverter.PutBytes(CInt(BcpServiceClass.FieldBus), result, 0, Endianness.BigEndian)
        BinaryConverter.PutBytes(CInt(pdu), result, 8, Endianness.BigEndian)
        BinaryConverter.PutBytes(service, result, 12, Endianness.BigEndian)
        Array.Copy(encoded, 0, result, 16, encoded.Length)
        Return result
    End Function

    Private Shared Function Decode(Of T)(members As Byte()) As T
        Return CType(New RequestDecoder().DecodeObject(GetType(T), members), T)
    End Function

    ''' <summary>The client writes an empty string as a bare zero length, others with a two-byte length after it.</summary>
    Private Class RequestDecoder
        Inherits BcpDecoder

        Protected Overrides Function DecodeString(stream As IO.Stream) As String
            Dim lengthBytes(3) As Byte
            stream.Read(lengthBytes, 0, 4)
            Dim size As Integer = BinaryConverter.ToInt32(lengthBytes, 0, Endianness.BigEndian)
            If size = 0 Then Return String.Empty
            stream.ReadByte()
            stream.ReadByte()
            Dim data(size - 1) As Byte
            stream.Read(data, 0, size)
            Return System.Text.Encoding.UTF8.GetString(data)
        End Function
    End Class

    ''' <summary>The client reads every string as a length, two bytes, then the UTF-8 bytes, the empty string too.</summary>
    Private Class ResponseEncoder
        Inherits BcpEncoder

        Protected Overrides Sub EncodeString(value As String, stream As IO.Stream)
            If String.IsNullOrEmpty(value) Then
                stream.Write(New Byte(5) {}, 0, 6)
            Else
                MyBase.EncodeString(value, stream)
            End If
        End Sub
    End Class

    Private Shared Function Failure(code As DatabaseResponseCode) As DatabaseErrorResponse
        Return New DatabaseErrorResponse With {.ResponseCode = code}
    End Function

    Private Function AnswerDatabase(session As Session, service As DatabaseServiceType, members As Byte()) As Object
        Select Case service
            Case DatabaseServiceType.SetSessionSettings
                Dim request As SetSessionSettingsRequest = Decode(Of SetSessionSettingsRequest)(members)
                If request.MajorProtocolVersion <> 3 Then Return Failure(DatabaseResponseCode.IncompatibleVersion)
                Return New DatabaseSuccessResponse()

            Case DatabaseServiceType.GetChallenge
                Dim random(15) As Byte
                Using generator As New RNGCryptoServiceProvider()
                    generator.GetBytes(random)
                End Using
                session.Challenge = Convert.ToBase64String(random)
                Return New GetChallengeSuccessResponse With {.Challenge = session.Challenge}

            Case DatabaseServiceType.AuthenticateDigest
                ' The digest is Base64(MD5(user:password:challenge)) over the last challenge handed out.
                Dim request As AuthenticateDigestRequest = Decode(Of AuthenticateDigestRequest)(members)
                Dim user As XElement = Nothing
                If session.Challenge Is Nothing OrElse Not m_Station.Users.TryGetValue(request.Username, user) Then Return Failure(DatabaseResponseCode.InvalidSessionCode)
                Dim expected As String
                Using md5Hash As MD5 = MD5.Create()
                    expected = Convert.ToBase64String(md5Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(request.Username & ":" & CStr(user.Attribute("password")) & ":" & session.Challenge)))
                End Using
                session.Challenge = Nothing
                If request.Digest <> expected Then Return Failure(DatabaseResponseCode.InvalidSessionCode)
                session.UserName = request.Username
                Return New DatabaseSuccessResponse()

            Case DatabaseServiceType.GetServerInfo
                Return New GetServerInfoSuccessResponse With {
                    .ServerType = BcpServerType.NiagaraAX,
                    .DatabaseVersion = m_Station.Version,
                    .SupportedFieldBuses = m_Station.FieldBuses.ToArray(),
                    .ProtocolVersion = ProtocolVersion,
                    .BackProtocolVersion = ProtocolVersion,
                    .SessionProtocolVersion = ProtocolVersion,
                    .BcpServerVersion = m_Station.Version,
                    .SystemHandle = m_Station.SystemHandle,
                    .BcpServiceHandle = m_Station.ServiceHandle}
        End Select

        If session.UserName Is Nothing Then Return Failure(DatabaseResponseCode.InvalidSessionCode)

        Select Case service
            Case DatabaseServiceType.GetUserInfo
                Dim request As GetUserInfoRequest = Decode(Of GetUserInfoRequest)(members)
                Dim name As String = If(String.IsNullOrEmpty(request.UserName), session.UserName, request.UserName)
                If Not m_Station.Users.ContainsKey(name) Then Return Failure(DatabaseResponseCode.InvalidRequestArgument)
                Return New GetUserInfoSuccessResponse With {.Info = m_Station.GetUserInfo(name)}

            Case DatabaseServiceType.GetNetworkTree
                Dim request As GetNetworkTreeRequest = Decode(Of GetNetworkTreeRequest)(members)
                Dim start As XElement = m_Station.FindNode(request.StartPointHandle)
                If start Is Nothing Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                Dim tree As New XElement("Tree")
                Dim properties As New HashSet(Of String)(request.PropertiesToInclude)
                If start Is m_Station.Tree Then
                    For Each network As XElement In start.Elements("Net")
                        tree.Add(CopyNode(network, properties, request.BuildMode, request.Depth))
                    Next
                Else
                    tree.Add(CopyNode(start, properties, request.BuildMode, request.Depth))
                End If
                Return New GetNetworkTreeSuccessResponse With {.XmlTree = tree.ToString(SaveOptions.DisableFormatting)}

            Case DatabaseServiceType.GetNodeInfo
                Dim request As GetNodeInfoRequest = Decode(Of GetNodeInfoRequest)(members)
                Dim node As XElement = m_Station.FindNode(request.NodeHandle)
                If node Is Nothing OrElse node Is m_Station.Tree Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                Dim network As XElement = node.AncestorsAndSelf("Net").First()
                Return New GetNodeInfoSuccessResponse With {
                    .ObjectType = If(node.Name = "Dev", BcpObjectType.Device, If(node.Name = "Fol", BcpObjectType.Folder, BcpObjectType.Network)),
                    .ObjectName = CStr(node.Attribute("n")),
                    .ObjectPath = "/" & String.Join("/", node.AncestorsAndSelf().TakeWhile(Function(x) x IsNot m_Station.Tree).Reverse().Select(Function(x) CStr(x.Attribute("n")))),
                    .NetworkName = CStr(network.Attribute("n")),
                    .NetworkHandle = CStr(network.Attribute("h")),
                    .ParentHandle = If(CStr(node.Parent.Attribute("h")), String.Empty),
                    .LocalDeviceHandle = LocalDeviceHandle(network)}

            Case DatabaseServiceType.ReadFile
                Dim request As ReadFileRequest = Decode(Of ReadFileRequest)(members)
                Dim data As Byte() = Nothing
                SyncLock m_Station.Files
                    If Not m_Station.Files.TryGetValue(request.FileName, data) Then Return Failure(DatabaseResponseCode.FileError)
                End SyncLock
                Return New ReadFileSuccessResponse With {.Data = data}

            Case DatabaseServiceType.ListFiles
                ' Files are named by their full path, folders separated by "\" ("h:12\config\a.txt").
                Dim request As ListFilesAndFoldersRequest = Decode(Of ListFilesAndFoldersRequest)(members)
                Dim prefix As String = request.DirectoryPath.TrimEnd("\"c) & "\"
                Dim files As New List(Of String)
                Dim folders As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
                SyncLock m_Station.Files
                    For Each name As String In m_Station.Files.Keys
                        If Not name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Continue For
                        Dim relative As String = name.Substring(prefix.Length)
                        If relative.Contains("\") Then folders.Add(relative.Substring(0, relative.IndexOf("\"c)))
                        If (request.Recursive OrElse Not relative.Contains("\")) AndAlso (String.IsNullOrEmpty(request.Filter) OrElse IO.Path.GetFileName(relative) Like request.Filter) Then files.Add(relative)
                    Next
                End SyncLock
                If files.Count = 0 AndAlso folders.Count = 0 Then Return Failure(DatabaseResponseCode.FileError)
                Return New ListFilesAndFoldersSuccessResponse With {.Folders = folders.ToArray(), .Files = files.ToArray()}

            Case DatabaseServiceType.DeleteFileFolder
                Dim request As DeleteFileAndFolderRequest = Decode(Of DeleteFileAndFolderRequest)(members)
                If Not Users(session).CanWrite Then Return Failure(DatabaseResponseCode.InvalidRequestArgument)
                SyncLock m_Station.Files
                    Dim folder As String = request.FileName.TrimEnd("\"c) & "\"
                    Dim names As List(Of String) = m_Station.Files.Keys.Where(Function(x) String.Equals(x, request.FileName, StringComparison.OrdinalIgnoreCase) OrElse (request.Recursive AndAlso x.StartsWith(folder, StringComparison.OrdinalIgnoreCase))).ToList()
                    If names.Count = 0 Then Return Failure(DatabaseResponseCode.FileError)
                    names.ForEach(Sub(x) m_Station.Files.Remove(x))
                End SyncLock
                Return New DatabaseSuccessResponse()

            Case DatabaseServiceType.WriteFile
                Dim request As WriteFileRequest = Decode(Of WriteFileRequest)(members)
                If Not Users(session).CanWrite Then Return Failure(DatabaseResponseCode.InvalidRequestArgument)
                SyncLock m_Station.Files
                    If Not request.Create AndAlso Not m_Station.Files.ContainsKey(request.FileName) Then Return Failure(DatabaseResponseCode.FileError)
                    m_Station.Files(request.FileName) = If(request.Data, New Byte() {})
                End SyncLock
                Return New DatabaseSuccessResponse()
        End Select

        Return Failure(DatabaseResponseCode.ServiceNotImplemented)
    End Function

    ''' <summary>The handle of the network's local device: the device whose instance (did) is the network's ldid.</summary>
    Private Shared Function LocalDeviceHandle(network As XElement) As String
        Dim local As XElement = network.Descendants("Dev").FirstOrDefault(Function(x) CStr(x.Attribute("did")) = CStr(network.Attribute("ldid")))
        Return If(local Is Nothing, String.Empty, CStr(local.Attribute("h")))
    End Function

    Private Function Users(session As Session) As Braretix.Network.Data.Roles.BcpUser
        Return New Braretix.Network.Data.Roles.BcpUser(m_Station.GetUserInfo(session.UserName))
    End Function

    ''' <summary>
    ''' Copies a Net, Fol or Dev element with only the requested attributes, down to the given depth (0: all).
    ''' AllLonDevices lists the devices of the node directly under it, without folders.
    ''' </summary>
    Private Shared Function CopyNode(node As XElement, properties As HashSet(Of String), mode As DatabaseTreeBuildMode, depth As Integer) As XElement
        Dim copy As New XElement(node.Name, node.Attributes().Where(Function(x) properties.Contains(x.Name.LocalName)))
        If depth = 1 Then Return copy
        If mode = DatabaseTreeBuildMode.AllLonDevices Then
            For Each device As XElement In node.Descendants("Dev")
                copy.Add(CopyNode(device, properties, mode, 1))
            Next
        Else
            For Each child As XElement In node.Elements().Where(Function(x) x.Name = "Fol" OrElse x.Name = "Dev")
                copy.Add(CopyNode(child, properties, mode, Math.Max(0, depth - 1)))
            Next
        End If
        Return copy
    End Function

End Class

