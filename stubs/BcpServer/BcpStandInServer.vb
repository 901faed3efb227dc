' Stand-in for a BCP server (a Niagara AX station or gateway), which can't be had here: answers the BCP v3
' frames the client writes (24-byte header: sequence number, total length, request flag; then the payload:
' service class, service, members encoded by 028's BcpEncoder) for the Database services the client opens a
' session with: session settings, challenge and digest authentication (an enabled user's), server and user info, network tree,
' node info (a LON station's tree: its devices with their LON attributes), device state, slot rename (a LON device's network variables), database object value (a node's Slot elements), device property read, station file list, read, write and delete; and the BACnet field bus services ReadProperty, WriteProperty,
' ReadPropertyMultiple, AtomicReadFile and AtomicWriteFile (stream access) on the station's devices, whose program
' objects carry out the program changes written to them, and ConfirmedPrivateTransfer from the device's private services;
' the LON field bus services GetDeviceState (the device's state), GetDeviceTemplate (its DeviceTemplate element), ReadFtp
' (its DeviceFile elements by file index) and WriteFtp (kept in those elements while the stand-in runs), configuration
' property reads and writes (its CpValues element, by offset), network variable management data (its template's NV
' attributes), network variable reads and writes (an NV's value; a request written to nviRequest moves the state of a ShortStack
' program loader's nvoProgramStatus) and explicit messages (its Message elements' responses).
' A field bus request before login, or a write from a user who may not write, gets the device's BACnet error. Other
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
Imports Lon = Braretix.Network.Data.Lon.AX.Protocol.v3

Public Class BcpStandInServer

    Private Const HeaderSize As Integer = 24
    Private Const ProtocolVersion As String = "3.7"
    Private Const ReadPropertyService As Integer = 12
    Private Const WritePropertyService As Integer = 15
    Private Const ReadPropertyMultipleService As Integer = 14
    Private Const AtomicReadFileService As Integer = 6
    Private Const AtomicWriteFileService As Integer = 7
    Private Const ConfirmedPrivateTransferService As Integer = 18
    Private Const LonGetDeviceStateService As Integer = 2
    Private Const LonGetDeviceTemplateService As Integer = 20
    Private Const LonReadFtpService As Integer = 6
    Private Const LonWriteFtpService As Integer = 7
    Private Const LonReadCpService As Integer = 0
    Private Const LonWriteCpService As Integer = 1

    Private ReadOnly m_Station As BcpStation
    Private ReadOnly m_Listener As TcpListener

    Public Sub New(station As BcpStation, port As Integer)
        m_Station = station
        m_Listener = New TcpListener(IPAddress.Loopback, port)
        m_Listener.Start()
    End Sub

    ''' <summary>Accepts clients until the process ends, one thread per connection.</summary>
    Public Sub Run()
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

        ' A BACnet field bus request carries 0 after its service class, a LON one 1.
        If serviceClass = BcpServiceClass.FieldBus AndAlso service = 0 Then
            Dim fieldBusService As Integer = BinaryConverter.ToInt32(payload, 12, Endianness.BigEndian)
            Dim fieldBusMembers(payload.Length - 17) As Byte
            Array.Copy(payload, 16, fieldBusMembers, 0, fieldBusMembers.Length)
            ' Before login, and for a write from a user who may not write, the device's BACnet error.
            Dim refused As ErrorCode? = If(session.UserName Is Nothing, ErrorCode.PasswordFailure, If((fieldBusService = WritePropertyService OrElse fieldBusService = AtomicWriteFileService) AndAlso Not Users(session).CanWrite, ErrorCode.WriteAccessDenied, CType(Nothing, ErrorCode?)))
            If refused.HasValue Then
                Dim request As FieldBusAddress = Decode(Of FieldBusAddress)(fieldBusMembers)
                Return FieldBusAnswer(PduType.Error, fieldBusService, New FieldBusErrorResponse With {
                    .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
                    .ErrorClass = If(refused.Value = ErrorCode.PasswordFailure, ErrorClass.Security, ErrorClass.Property), .ErrorCode = refused.Value})
            End If
            If fieldBusService = ReadPropertyService Then Return AnswerReadProperty(Decode(Of ReadPropertyRequest)(fieldBusMembers))
            If fieldBusService = WritePropertyService Then Return AnswerWriteProperty(Decode(Of WritePropertyRequest)(fieldBusMembers))
            If fieldBusService = ReadPropertyMultipleService Then Return AnswerReadPropertyMultiple(Decode(Of ReadPropertyMultipleRequest)(fieldBusMembers))
            If fieldBusService = AtomicReadFileService Then Return AnswerAtomicReadFile(Decode(Of AtomicReadFileRequest)(fieldBusMembers))
            If fieldBusService = AtomicWriteFileService Then Return AnswerAtomicWriteFile(Decode(Of AtomicWriteFileRequest)(fieldBusMembers))
            If fieldBusService = ConfirmedPrivateTransferService Then Return AnswerConfirmedPrivateTransfer(Decode(Of ConfirmedPrivateTransferRequest)(fieldBusMembers))
        End If

        ' A LON field bus request: the device's state and template, from the station file.
        If serviceClass = BcpServiceClass.FieldBus AndAlso service = 1 Then
            Dim lonService As Integer = BinaryConverter.ToInt32(payload, 12, Endianness.BigEndian)
            Dim lonMembers(payload.Length - 17) As Byte
            Array.Copy(payload, 16, lonMembers, 0, lonMembers.Length)
            If lonService = LonGetDeviceStateService Then Return AnswerLonDeviceState(Decode(Of Lon.GetDeviceStateRequest)(lonMembers))
            If lonService = LonReadFtpService Then Return AnswerLonReadFtp(Decode(Of Lon.ReadFtpRequest)(lonMembers))
            If lonService = LonWriteFtpService Then Return AnswerLonWriteFtp(Decode(Of Lon.WriteFtpRequest)(lonMembers))
            If lonService = LonGetDeviceTemplateService Then Return AnswerLonDeviceTemplate(Decode(Of Lon.GetDeviceTemplateRequest)(lonMembers))
            If lonService = LonReadCpService Then Return AnswerLonReadCp(Decode(Of Lon.ReadConfigurationPropertyRequest)(lonMembers))
            If lonService = LonWriteCpService Then Return AnswerLonWriteCp(Decode(Of Lon.WriteConfigurationPropertyRequest)(lonMembers))
            If lonService = Lon.FieldBusServiceCode.GetNetworkVariableManagement Then Return AnswerLonNvManagement(Decode(Of Lon.GetNetworkVariableManagementRequest)(lonMembers))
            If lonService = Lon.FieldBusServiceCode.ReadNetworkVariable Then Return AnswerLonReadNv(Decode(Of Lon.ReadNetworkVariableRequest)(lonMembers))
            If lonService = Lon.FieldBusServiceCode.WriteNetworkVariable Then Return AnswerLonWriteNv(Decode(Of Lon.WriteNetworkVariableRequest)(lonMembers))
            If lonService = Lon.FieldBusServiceCode.SendExplicitMessage Then Return AnswerLonExplicitMessage(Decode(Of Lon.SendExplicitMessageRequest)(lonMembers))
            If lonService = Lon.FieldBusServiceCode.ChangeNetworkVariableType Then Return AnswerLonChangeNvType(Decode(Of Lon.ChangeNetworkVariableTypeRequest)(lonMembers))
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

    ''' <summary>A LON device's state: its station file state (s), as the device reports it.</summary>
    Private Function AnswerLonDeviceState(request As Lon.GetDeviceStateRequest) As Byte()
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return LonFailed(LonGetDeviceStateService)
        Return LonAnswer(PduType.Response, LonGetDeviceStateService, New Lon.GetDeviceStateSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .NodeState = CType(CInt(device.Attribute("s")), Braretix.Network.Data.Lon.DeviceState)})
    End Function

    ''' <summary>A LON device's template (its LonMark objects and network variables): the DeviceTemplate element of its station file entry.</summary>
    Private Function AnswerLonDeviceTemplate(request As Lon.GetDeviceTemplateRequest) As Byte()
        Dim template As XElement = m_Station.FindNode(request.DeviceHandle)?.Element("DeviceTemplate")
        If template Is Nothing Then Return LonFailed(LonGetDeviceTemplateService)
        Return LonAnswer(PduType.Response, LonGetDeviceTemplateService, New Lon.GetDeviceTemplateSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .XmlTemplate = template.ToString()})
    End Function

    ''' <summary>A LON device's file (FTP): up to BufferLength bytes from StartPosition of its DeviceFile element of that index (none: empty).</summary>
    Private Function AnswerLonReadFtp(request As Lon.ReadFtpRequest) As Byte()
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return LonFailed(LonReadFtpService)
        Dim file As XElement = device.Elements("DeviceFile").FirstOrDefault(Function(x) CInt(x.Attribute("instance")) = request.FileIndex)
        Dim data As Byte() = If(file Is Nothing, New Byte() {}, LonFileData(file))
        Return LonAnswer(PduType.Response, LonReadFtpService, New Lon.ReadFtpSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .Data = data.Skip(request.StartPosition).Take(request.BufferLength).ToArray()})
    End Function

    ''' <summary>A write to a LON device's file (FTP): the bytes are kept from StartPosition in its DeviceFile element of that index (made if missing).</summary>
    Private Function AnswerLonWriteFtp(request As Lon.WriteFtpRequest) As Byte()
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return LonFailed(LonWriteFtpService)
        Dim file As XElement = device.Elements("DeviceFile").FirstOrDefault(Function(x) CInt(x.Attribute("instance")) = request.FileIndex)
        If file Is Nothing Then
            file = New XElement("DeviceFile", New XAttribute("instance", request.FileIndex), New XAttribute("value", ""))
            device.Add(file)
        End If
        Dim data As Byte() = LonFileData(file)
        If data.Length < request.StartPosition + request.Data.Length Then Array.Resize(data, request.StartPosition + request.Data.Length)
        Array.Copy(request.Data, 0, data, request.StartPosition, request.Data.Length)
        file.SetAttributeValue("value", BitConverter.ToString(data).Replace("-", ""))
        Return LonAnswer(PduType.Response, LonWriteFtpService, New Lon.FieldBusSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId, .DeviceNodeId = request.DeviceNodeId})
    End Function

    ''' <summary>A LON device's FTP file: its value, then 0xFF up to its size (blank flash, where nothing was written yet).</summary>
    Private Shared Function LonFileData(file As XElement) As Byte()
        Dim data As Byte() = FromHex(CStr(file.Attribute("value")))
        Dim size As Integer = If(file.Attribute("size") Is Nothing, 0, CInt(file.Attribute("size")))
        Return data.Concat(Enumerable.Repeat(CByte(&HFF), Math.Max(0, size - data.Length))).ToArray()
    End Function

    ''' <summary>
    ''' A LON device's configuration property values: Length bytes from each Offset of its configuration value memory
    ''' (the CpValues element of its station file entry, hex; bytes past its end read 0), where its template's CPs sit.
    ''' </summary>
    Private Function AnswerLonReadCp(request As Lon.ReadConfigurationPropertyRequest) As Byte()
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return LonFailed(LonReadCpService)
        Dim memory As Byte() = FromHex(If(CStr(device.Element("CpValues")?.Attribute("value")), ""))
        Dim values As New List(Of Byte())
        For i As Integer = 0 To request.Offset.Count - 1
            Dim value(request.Length(i) - 1) As Byte
            If request.Offset(i) < memory.Length Then Array.Copy(memory, request.Offset(i), value, 0, Math.Min(value.Length, memory.Length - request.Offset(i)))
            values.Add(value)
        Next
        Return LonAnswer(PduType.Response, LonReadCpService, New Lon.ReadConfigurationPropertySuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .Value = values.ToArray(), .ValueResponseCode = values.Select(Function(v) Lon.FieldBusResponseCode.OK).ToArray()})
    End Function

    ''' <summary>A write of configuration property values: each Value kept from its Offset in the device's CpValues element (made if missing).</summary>
    Private Function AnswerLonWriteCp(request As Lon.WriteConfigurationPropertyRequest) As Byte()
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return LonFailed(LonWriteCpService)
        If device.Element("CpValues") Is Nothing Then device.Add(New XElement("CpValues", New XAttribute("value", "")))
        Dim memory As Byte() = FromHex(CStr(device.Element("CpValues").Attribute("value")))
        For i As Integer = 0 To request.Offset.Count - 1
            If memory.Length < request.Offset(i) + request.Value(i).Length Then Array.Resize(memory, request.Offset(i) + request.Value(i).Length)
            Array.Copy(request.Value(i), 0, memory, request.Offset(i), request.Value(i).Length)
        Next
        device.Element("CpValues").SetAttributeValue("value", BitConverter.ToString(memory).Replace("-", ""))
        Return LonAnswer(PduType.Response, LonWriteCpService, New Lon.WriteConfigurationPropertySuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .ValueResponseCode = request.Offset.Select(Function(o) Lon.FieldBusResponseCode.OK).ToArray()})
    End Function

    ''' <summary>
    ''' A LON explicit message: the response (value, hex) of the device's Message element of that code whose request (hex) the
    ''' message's data starts with; a device without one does not answer (the service fails).
    ''' </summary>
    Private Function AnswerLonExplicitMessage(request As Lon.SendExplicitMessageRequest) As Byte()
        Dim service As Integer = Lon.FieldBusServiceCode.SendExplicitMessage
        Dim data As Byte() = If(request.MessageData, New Byte() {})
        Dim message As XElement = FindLonDevice(request.DeviceHandle)?.Elements("Message").FirstOrDefault(
            Function(x) CInt(x.Attribute("code")) = request.MessageCode AndAlso data.Take(CStr(x.Attribute("request")).Length \ 2).SequenceEqual(FromHex(CStr(x.Attribute("request")))))
        If message Is Nothing Then Return LonFailed(service)
        Return LonAnswer(PduType.Response, service, New Lon.SendExplicitMessageSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId,
            .DeviceNodeId = request.DeviceNodeId, .MessageCode = request.MessageCode, .MessageData = FromHex(CStr(message.Attribute("value")))})
    End Function

    ''' <summary>The network variables of a LON device's template by index (NV elements), or Nothing for a device or index it lacks.</summary>
    Private Function FindLonNvs(request As Lon.FieldBusConfirmedRequest, indexes As List(Of Integer)) As List(Of XElement)
        Dim device As XElement = FindLonDevice(request.DeviceHandle)
        If device Is Nothing Then Return Nothing
        Dim nvs As List(Of XElement) = indexes.Select(Function(index) device.Descendants("NV").FirstOrDefault(Function(nv) CInt(nv.Attribute("index")) = index)).ToList()
        Return If(nvs.Contains(Nothing), Nothing, nvs)
    End Function

    ''' <summary>
    ''' A LON device's network variable management data: the type of each variable asked (its NV's typeIndex; scope, default 0;
    ''' typeProgramId, default the standard set's) and its selector (selector, default 0x3FFF minus its index).
    ''' </summary>
    Private Function AnswerLonNvManagement(request As Lon.GetNetworkVariableManagementRequest) As Byte()
        Dim service As Integer = Lon.FieldBusServiceCode.GetNetworkVariableManagement
        Dim nvs As List(Of XElement) = FindLonNvs(request, request.NetworkVariableIndex)
        If nvs Is Nothing OrElse nvs.Any(Function(nv) nv.Attribute("typeIndex") Is Nothing) Then Return LonFailed(service)
        Return LonAnswer(PduType.Response, service, New Lon.GetNetworkVariableManagementSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId, .DeviceNodeId = request.DeviceNodeId,
            .TypeIndex = nvs.Select(Function(nv) CInt(nv.Attribute("typeIndex"))).ToArray(),
            .TypeScope = nvs.Select(Function(nv) If(CType(nv.Attribute("scope"), Integer?), 0)).ToArray(),
            .ProgramId = nvs.Select(Function(nv) If(CStr(nv.Attribute("typeProgramId")), "0000000000000000")).ToArray(),
            .Selector = nvs.Select(Function(nv) If(CType(nv.Attribute("selector"), Integer?), &H3FFF - CInt(nv.Attribute("index")))).ToArray(),
            .ValueResponseCode = nvs.Select(Function(nv) Lon.FieldBusResponseCode.OK).ToArray()})
    End Function

    ''' <summary>A LON device's network variable values: each NV's value (hex; zeros of its length when it has none).</summary>
    Private Function AnswerLonReadNv(request As Lon.ReadNetworkVariableRequest) As Byte()
        Dim service As Integer = Lon.FieldBusServiceCode.ReadNetworkVariable
        Dim nvs As List(Of XElement) = FindLonNvs(request, request.NetworkVariableIndex)
        If nvs Is Nothing Then Return LonFailed(service)
        Return LonAnswer(PduType.Response, service, New Lon.ReadNetworkVariableSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId, .DeviceNodeId = request.DeviceNodeId,
            .Value = nvs.Select(Function(nv) If(nv.Attribute("value") Is Nothing, New Byte(CInt(nv.Attribute("length")) - 1) {}, FromHex(CStr(nv.Attribute("value"))))).ToArray(),
            .ValueResponseCode = nvs.Select(Function(nv) Lon.FieldBusResponseCode.OK).ToArray()})
    End Function

    ''' <summary>A write of LON network variable values: kept in each NV's value while the stand-in runs.</summary>
    Private Function AnswerLonWriteNv(request As Lon.WriteNetworkVariableRequest) As Byte()
        Dim service As Integer = Lon.FieldBusServiceCode.WriteNetworkVariable
        Dim nvs As List(Of XElement) = FindLonNvs(request, request.NetworkVariableIndex)
        If nvs Is Nothing Then Return LonFailed(service)
        For i As Integer = 0 To nvs.Count - 1
            nvs(i).SetAttributeValue("value", BitConverter.ToString(request.Value(i)).Replace("-", ""))
            ' A request written to the node object's nviRequest (object index, request): the LonMark object of that index (its
            ' place in the template) with an nvoProgramStatus (a ShortStack program loader) takes at once the state the request
            ' leads to: disable halted, enable, restart and commit download running, prepare download idle.
            Dim value As Byte() = request.Value(i)
            If CStr(nvs(i).Attribute("name")) <> "nviRequest" OrElse value.Length < 3 Then Continue For
            Dim state As String = If(value(2) = 1, "04", If(value(2) = 7 OrElse value(2) = 18 OrElse value(2) = 21, "03", If(value(2) = 20, "01", Nothing)))
            Dim status As XElement = FindLonDevice(request.DeviceHandle).Descendants("LMO").ElementAtOrDefault(value(0) * 256 + value(1))?.Descendants("NV").FirstOrDefault(Function(nv) CStr(nv.Attribute("name")) = "nvoProgramStatus")
            If state IsNot Nothing Then status?.SetAttributeValue("value", state)
        Next
        Return LonAnswer(PduType.Response, service, New Lon.WriteNetworkVariableSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId, .DeviceNodeId = request.DeviceNodeId,
            .ValueResponseCode = nvs.Select(Function(nv) Lon.FieldBusResponseCode.OK).ToArray()})
    End Function

    ''' <summary>A type change of LON network variables: each NV takes the new type (typeIndex, scope, typeProgramId) at once.</summary>
    Private Function AnswerLonChangeNvType(request As Lon.ChangeNetworkVariableTypeRequest) As Byte()
        Dim service As Integer = Lon.FieldBusServiceCode.ChangeNetworkVariableType
        Dim nvs As List(Of XElement) = FindLonNvs(request, request.NetworkVariableIndex)
        If nvs Is Nothing Then Return LonFailed(service)
        For i As Integer = 0 To nvs.Count - 1
            nvs(i).SetAttributeValue("typeIndex", request.TypeIndex(i))
            nvs(i).SetAttributeValue("scope", request.TypeScope(i))
            nvs(i).SetAttributeValue("typeProgramId", request.ProgramId(i))
        Next
        Return LonAnswer(PduType.Response, service, New Lon.ChangeNetworkVariableTypeSuccessResponse With {
            .NetworkInterfaceName = request.NetworkInterfaceName, .DeviceHandle = request.DeviceHandle, .DeviceSubnetId = request.DeviceSubnetId, .DeviceNodeId = request.DeviceNodeId})
    End Function

    ''' <summary>The station's LON device of a field bus request's handle, or Nothing where the handle names no device.</summary>
    Private Function FindLonDevice(handle As String) As XElement
        Dim device As XElement = m_Station.FindNode(handle)
        Return If(device IsNot Nothing AndAlso device.Name = "Dev", device, Nothing)
    End Function

    ''' <summary>A LON field bus service's failure answer.</summary>
    Private Shared Function LonFailed(service As Integer) As Byte()
        Return LonAnswer(PduType.Error, service, New Lon.FieldBusErrorResponse With {.ResponseCode = Lon.FieldBusResponseCode.Failed})
    End Function

    ''' <summary>Payload of a LON field bus response: service class, 1, PDU type, service, response code, then the encoded object.</summary>
    Private Shared Function LonAnswer(pdu As PduType, service As Integer, response As Object) As Byte()
        Dim encoded As Byte() = New ResponseEncoder().EncodeObject(response)
        Dim result(encoded.Length + 19) As Byte
        BinaryConverter.PutBytes(CInt(BcpServiceClass.FieldBus), result, 0, Endianness.BigEndian)
        BinaryConverter.PutBytes(1, result, 4, Endianness.BigEndian)
        BinaryConverter.PutBytes(CInt(pdu), result, 8, Endianness.BigEndian)
        BinaryConverter.PutBytes(service, result, 12, Endianness.BigEndian)
        BinaryConverter.PutBytes(CInt(If(pdu = PduType.Response, Lon.FieldBusResponseCode.OK, Lon.FieldBusResponseCode.Failed)), result, 16, Endianness.BigEndian)
        Array.Copy(encoded, 0, result, 20, encoded.Length)
        Return result
    End Function

    ''' <summary>
    ''' ReadProperty: the value the station file holds for the device (bnet, mac), object and property,
    ''' as ASN.1 bytes; a missing device, object or property is answered with a BACnet error.
    ''' </summary>
    Private Function AnswerReadProperty(request As ReadPropertyRequest) As Byte()
        Dim device As XElement = FindDevice(request.NetworkNumber, request.MacAddress)
        Dim errorClass As ErrorClass = ErrorClass.Device
        Dim errorCode As ErrorCode = ErrorCode.UnknownDevice
        Dim bytes As Byte() = If(device Is Nothing, Nothing, FindValue(device, CInt(request.ObjectType), request.ObjectInstance, CInt(request.PropertyIdentifier), request.PropertyArrayIndex, errorClass, errorCode))

        If bytes Is Nothing Then
            Return FieldBusAnswer(PduType.Error, ReadPropertyService, New FieldBusErrorResponse With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress, .ErrorClass = errorClass, .ErrorCode = errorCode})
        End If
        Return FieldBusAnswer(PduType.ComplexAck, ReadPropertyService, New ReadPropertySuccessResponse With {
            .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
            .ObjectType = request.ObjectType, .ObjectInstance = request.ObjectInstance,
            .PropertyIdentifier = CInt(request.PropertyIdentifier), .PropertyArrayIndex = request.PropertyArrayIndex,
            .PropertyValue = bytes})
    End Function

    ''' <summary>
    ''' The ASN.1 bytes the station file holds for a property of a device's object (array index -1: the whole
    ''' property), or Nothing with the BACnet error for a missing object or property.
    ''' </summary>
    Private Function FindValue(device As XElement, objectType As Integer, instance As Integer, propertyId As Integer, index As Integer, ByRef errorClass As ErrorClass, ByRef errorCode As ErrorCode) As Byte()
        Dim value As XElement
        Dim objectProperties As List(Of XElement)
        SyncLock m_Station
            objectProperties = device.Elements("Prop").Where(Function(x) CInt(x.Attribute("object")) = objectType AndAlso CInt(x.Attribute("instance")) = instance).ToList()
            value = objectProperties.FirstOrDefault(Function(x) CInt(x.Attribute("id")) = propertyId AndAlso If(CType(x.Attribute("index"), Integer?), -1) = index)
            If value IsNot Nothing Then Return FromHex(CStr(value.Attribute("value")))
        End SyncLock
        ' A device object's clock: its Local_Date (56) and Local_Time (57) the file does not give are the machine's.
        If objectType = 8 AndAlso instance = CInt(device.Attribute("did")) AndAlso (propertyId = 56 OrElse propertyId = 57) Then
            Return Asn.AsnEncoder.Encode(If(propertyId = 56, CObj(DateInfo.FromSystemDate(Date.Now)), TimeInfo.FromSystemDate(Date.Now)))
        End If
        errorClass = If(objectProperties.Any(), ErrorClass.Property, ErrorClass.Object)
        errorCode = If(objectProperties.Any(), ErrorCode.UnknownProperty, ErrorCode.UnknownObject)
        Return Nothing
    End Function

    Private Shared Function FromHex(hex As String) As Byte()
        Dim bytes(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' ReadPropertyMultiple: for each object asked, each property's value from the station file, or its BACnet
    ''' error, as the ReadPropertyMultiple-ACK's ASN.1 bytes ([0] object, [1] { [2] property, [3] index,
    ''' [4] { value } or [5] { error class, error code } } per object); a missing device is a BACnet error.
    ''' </summary>
    Private Function AnswerReadPropertyMultiple(request As ReadPropertyMultipleRequest) As Byte()
        Dim device As XElement = FindDevice(request.NetworkNumber, request.MacAddress)
        If device Is Nothing Then
            Return FieldBusAnswer(PduType.Error, ReadPropertyMultipleService, New FieldBusErrorResponse With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress, .ErrorClass = ErrorClass.Device, .ErrorCode = ErrorCode.UnknownDevice})
        End If

        Using result As New IO.MemoryStream()
            For Each specification As ReadAccessSpecification In request.ReadSpecification.ListOfReadAccessSpecifications
                Dim identifier As ObjectIdentifier = specification.ObjectIdentifier
                WriteTag(result, 0, Unsigned((CUInt(identifier.ObjectType) << 22) Or CUInt(identifier.InstanceId), 4))
                result.WriteByte(&H1E)
                For Each reference As PropertyReference In specification.ListOfPropertyReferences
                    Dim errorClass As ErrorClass
                    Dim errorCode As ErrorCode
                    Dim value As Byte() = FindValue(device, CInt(identifier.ObjectType), CInt(identifier.InstanceId), CInt(reference.PropertyIdentifier), reference.PropertyArrayIndex, errorClass, errorCode)
                    WriteTag(result, 2, Unsigned(CUInt(reference.PropertyIdentifier), 1))
                    If reference.PropertyArrayIndex >= 0 Then WriteTag(result, 3, Unsigned(CUInt(reference.PropertyArrayIndex), 1))
                    If value IsNot Nothing Then
                        result.WriteByte(&H4E)
                        result.Write(value, 0, value.Length)
                        result.WriteByte(&H4F)
                    Else
                        ' Error class and code are application-tagged enumerations (tag 9).
                        result.WriteByte(&H5E)
                        For Each code As Byte() In {Unsigned(CUInt(errorClass), 1), Unsigned(CUInt(errorCode), 1)}
                            result.WriteByte(CByte(&H90 Or code.Length))
                            result.Write(code, 0, code.Length)
                        Next
                        result.WriteByte(&H5F)
                    End If
                Next
                result.WriteByte(&H1F)
            Next
            Return FieldBusAnswer(PduType.ComplexAck, ReadPropertyMultipleService, New ReadPropertyMultipleAck With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress, .ReadResult = result.ToArray()})
        End Using
    End Function

    ''' <summary>008's ReadPropertyMultipleSuccessResponse as it travels: its result is the ASN.1 bytes written above.</summary>
    Private Class ReadPropertyMultipleAck
        <BcpMember(0)> Public NetworkNumber As Integer
        <BcpMember(1)> Public MacAddress As Byte()
        <BcpMember(2)> Public ReadResult As Byte()
    End Class

    ''' <summary>A context tag (number below 15) with up to 4 bytes of data.</summary>
    Private Shared Sub WriteTag(stream As IO.Stream, tagNumber As Integer, data As Byte())
        stream.WriteByte(CByte((tagNumber << 4) Or &H8 Or data.Length))
        stream.Write(data, 0, data.Length)
    End Sub

    ''' <summary>An unsigned value, big-endian, in as few bytes as it takes but at least minimumLength.</summary>
    Private Shared Function Unsigned(value As UInteger, minimumLength As Integer) As Byte()
        Dim bytes As Byte() = BitConverter.GetBytes(value).Reverse().ToArray()
        Dim skip As Integer = 0
        While skip < 4 - minimumLength AndAlso bytes(skip) = 0
            skip += 1
        End While
        Return bytes.Skip(skip).ToArray()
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
            ' A program object carries out a change request at once: its state becomes the one the request leads to
            ' and the request goes back to Ready (both application-tagged enumerations).
            If request.ObjectType = ObjectType.Program AndAlso request.PropertyIdentifier = PropertyIdentifier.ProgramChange Then
                Dim change As ProgramRequest = CType(CType(request.PropertyValue, Byte()).Last(), ProgramRequest)
                value.SetAttributeValue("value", "9100")
                Dim state As XElement = objectProperties.FirstOrDefault(Function(x) CInt(x.Attribute("id")) = PropertyIdentifier.ProgramState)
                If state IsNot Nothing Then state.SetAttributeValue("value", "91" & CInt(Braretix.Network.Data.Bacnet.Program.GetTargetStateForProgramRequest(change)).ToString("X2"))
            End If
        End SyncLock
        Return FieldBusAnswer(PduType.SimpleAck, WritePropertyService, New FieldBusSuccessResponse With {.NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress})
    End Function

    ''' <summary>
    ''' ConfirmedPrivateTransfer: the result block of the device's PrivateService element of that service number (hex; the
    ''' client reads it as an ASN.1 octet string); a device without it answers as a device without that private service
    ''' does, with a Services / ServiceRequestDenied error.
    ''' </summary>
    Private Function AnswerConfirmedPrivateTransfer(request As ConfirmedPrivateTransferRequest) As Byte()
        Dim device As XElement = FindDevice(request.NetworkNumber, request.MacAddress)
        Dim service As XElement = device?.Elements("PrivateService").FirstOrDefault(Function(x) CInt(x.Attribute("number")) = request.ServiceNumber)
        If service Is Nothing Then
            Return FieldBusAnswer(PduType.Error, ConfirmedPrivateTransferService, New PrivateTransferError With {
                .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
                .ErrorClass = If(device Is Nothing, ErrorClass.Device, ErrorClass.Services), .ErrorCode = If(device Is Nothing, ErrorCode.UnknownDevice, ErrorCode.ServiceRequestDenied),
                .VendorIdentifier = request.VendorIdentifier, .ServiceNumber = request.ServiceNumber, .ErrorParameters = Asn.AsnEncoder.Encode(New Byte() {})})
        End If
        Return FieldBusAnswer(PduType.ComplexAck, ConfirmedPrivateTransferService, New ConfirmedPrivateTransferSuccessResponse With {
            .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress, .VendorIdentifier = request.VendorIdentifier,
            .ServiceNumber = request.ServiceNumber, .ResultBlock = Asn.AsnEncoder.Encode(FromHex(CStr(service.Attribute("value"))))})
    End Function

    ''' <summary>008's ConfirmedPrivateTransferErrorResponse as it travels: its error parameters are ASN.1 bytes.</summary>
    Private Class PrivateTransferError
        Inherits FieldBusErrorResponse
        <BcpMember(4)> Public VendorIdentifier As VendorIdentifier
        <BcpMember(5)> Public ServiceNumber As Integer
        <BcpMember(6)> Public ErrorParameters As Byte()
    End Class

    ''' <summary>The members every confirmed BACnet field bus request starts with.</summary>
    Private Class FieldBusAddress
        <BcpMember(0)> Public NetworkTimeOut As Integer
        <BcpMember(1)> Public NetworkNumber As Integer
        <BcpMember(2)> Public MacAddress As Byte()
    End Class

    ''' <summary>
    ''' AtomicReadFile, stream access: up to Count bytes from StartPosition of the device's File object
    ''' (a DeviceFile element of the station file); end of file when they reach its end.
    ''' </summary>
    Private Function AnswerAtomicReadFile(request As AtomicReadFileRequest) As Byte()
        Dim file As XElement = Nothing
        Dim data As Byte() = Nothing
        Dim failure As Byte() = FindDeviceFile(request.NetworkNumber, request.MacAddress, request.FileInstance, request.StreamAccess, request.StartPosition, AtomicReadFileService, file, data)
        If failure IsNot Nothing Then Return failure

        Dim count As Integer = Math.Max(0, Math.Min(request.Count, data.Length - request.StartPosition))
        Return FieldBusAnswer(PduType.ComplexAck, AtomicReadFileService, New AtomicReadFileSuccessResponse With {
            .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress,
            .EndOfFile = request.StartPosition + count >= data.Length, .StreamAccess = True,
            .StartPosition = request.StartPosition, .FileData = data.Skip(request.StartPosition).Take(count).ToArray(), .Count = count})
    End Function

    ''' <summary>
    ''' AtomicWriteFile, stream access: writes the data over the device's File object from StartPosition
    ''' (-1: its end), growing it as needed.
    ''' </summary>
    Private Function AnswerAtomicWriteFile(request As AtomicWriteFileRequest) As Byte()
        Dim file As XElement = Nothing
        Dim data As Byte() = Nothing
        Dim failure As Byte() = FindDeviceFile(request.NetworkNumber, request.MacAddress, request.FileInstance, request.StreamAccess, request.StartPosition, AtomicWriteFileService, file, data)
        If failure IsNot Nothing Then Return failure

        Dim written As Byte() = If(request.FileData, New Byte() {})
        Dim start As Integer = If(request.StartPosition = -1, data.Length, request.StartPosition)
        Dim content(Math.Max(data.Length, start + written.Length) - 1) As Byte
        Array.Copy(data, content, data.Length)
        Array.Copy(written, 0, content, start, written.Length)
        SyncLock m_Station
            file.SetAttributeValue("value", BitConverter.ToString(content).Replace("-", ""))
        End SyncLock
        Return FieldBusAnswer(PduType.ComplexAck, AtomicWriteFileService, New AtomicWriteFileSuccessResponse With {
            .NetworkNumber = request.NetworkNumber, .MacAddress = request.MacAddress, .StartPosition = start})
    End Function

    ''' <summary>
    ''' The DeviceFile element of a device's File object and its content, or the BACnet error answering the
    ''' request: unknown device or object, record access, a start position past the end.
    ''' </summary>
    Private Function FindDeviceFile(networkNumber As Integer, macAddress As Byte(), instance As Integer, streamAccess As Boolean, startPosition As Integer, service As Integer, ByRef file As XElement, ByRef data As Byte()) As Byte()
        Dim device As XElement = FindDevice(networkNumber, macAddress)
        Dim errorClass As ErrorClass = ErrorClass.Device
        Dim errorCode As ErrorCode = ErrorCode.UnknownDevice
        If device IsNot Nothing Then
            SyncLock m_Station
                file = device.Elements("DeviceFile").FirstOrDefault(Function(x) CInt(x.Attribute("instance")) = instance)
                If file IsNot Nothing Then data = FromHex(CStr(file.Attribute("value")))
                ' A size longer than the content: a file of that length, its unwritten bytes 0xFF (blank flash).
                If file IsNot Nothing AndAlso file.Attribute("size") IsNot Nothing AndAlso CInt(file.Attribute("size")) > data.Length Then data = data.Concat(Enumerable.Repeat(CByte(&HFF), CInt(file.Attribute("size")) - data.Length)).ToArray()
            End SyncLock
            errorClass = If(file Is Nothing, ErrorClass.Object, ErrorClass.Services)
            errorCode = If(file Is Nothing, ErrorCode.UnknownObject, If(Not streamAccess, ErrorCode.InvalidFileAccessMethod, ErrorCode.InvalidFileStartPosition))
            If file IsNot Nothing AndAlso streamAccess AndAlso startPosition >= -1 AndAlso startPosition <= data.Length Then Return Nothing
        End If
        Return FieldBusAnswer(PduType.Error, service, New FieldBusErrorResponse With {
            .NetworkNumber = networkNumber, .MacAddress = macAddress, .ErrorClass = errorClass, .ErrorCode = errorCode})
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

    ''' <summary>
    ''' The client writes an empty string as a bare zero length, others with a two-byte length after it. A
    ''' ReadPropertyMultiple specification is read from its ASN.1 bytes by 008's decoder, other ASN.1 members stay bytes.
    ''' </summary>
    Private Class RequestDecoder
        Inherits BcpDecoder

        Protected Overrides Sub DecodeMember(member As BcpMemberInfo, obj As Object, stream As IO.Stream)
            If member.MemberType Is GetType(ReadPropertyMultipleSpecification) Then
                member.SetValue(obj, Asn.AsnDecoder.Decode(member.MemberType, DecodeByteArray(stream)))
            Else
                MyBase.DecodeMember(member, obj, stream)
            End If
        End Sub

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
                If request.Digest <> expected OrElse CStr(user.Attribute("enabled")) = "false" Then Return Failure(DatabaseResponseCode.InvalidSessionCode)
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

            Case DatabaseServiceType.GetDeviceState
                ' Online unless the station file says online="false".
                Dim request As GetDeviceStateRequest = Decode(Of GetDeviceStateRequest)(members)
                Dim device As XElement = m_Station.FindNode(request.DeviceHandle)
                If device Is Nothing OrElse device.Name <> "Dev" Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                Return New GetDeviceStateSuccessResponse With {.State = If(CStr(device.Attribute("online")) = "false", DatabaseDeviceState.Offline, DatabaseDeviceState.Online)}

            Case DatabaseServiceType.RenameSlot
                ' Each handle is a BQL query and a device handle ("bql:select ... where nvProps.nvIndex='4'|h:22", or
                ' "... where name='Program'|h:22"): the network variable of that index, or the entry of that name, of the
                ' device's template takes the display name as its station (AX) name.
                Dim request As RenameSlotRequest = Decode(Of RenameSlotRequest)(members)
                If Not Users(session).CanWrite Then Return Failure(DatabaseResponseCode.InvalidRequestArgument)
                For i As Integer = 0 To request.Handles.Count - 1
                    Dim parts As String() = request.Handles(i).Split("|"c)
                    Dim template As XElement = m_Station.FindNode(parts.Last())?.Element("DeviceTemplate")
                    Dim match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(parts(0), "(nvIndex|name)='([^']*)'")
                    Dim slot As XElement = template?.Descendants().FirstOrDefault(Function(x) match.Success AndAlso CStr(x.Attribute(If(match.Groups(1).Value = "nvIndex", "index", "name"))) = match.Groups(2).Value)
                    If slot Is Nothing Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                    SyncLock m_Station
                        slot.SetAttributeValue("axName", request.DisplayNames(i))
                    End SyncLock
                Next
                Return New DatabaseSuccessResponse()

            Case DatabaseServiceType.GetObjectValue
                ' A value of the database below a node (a device's "BcpParameters/<name>"): its Slot element, empty when it has none.
                Dim request As GetObjectValueRequest = Decode(Of GetObjectValueRequest)(members)
                Dim node As XElement = m_Station.FindNode(request.ObjectHandle)
                If node Is Nothing Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                Dim slot As XElement = node.Elements("Slot").FirstOrDefault(Function(x) CStr(x.Attribute("path")) = request.ObjectPath)
                Return New GetObjectValueSuccessResponse With {.Value = If(CStr(slot?.Attribute("value")), String.Empty)}

            Case DatabaseServiceType.ReadProperty
                ' A device's property as the station's database holds it (the client reads its local device this way).
                Dim request As Braretix.Network.Data.Bacnet.BcpProtocol.Database.ReadPropertyRequest = Decode(Of Braretix.Network.Data.Bacnet.BcpProtocol.Database.ReadPropertyRequest)(members)
                Dim device As XElement = m_Station.FindNode(request.DeviceHandle)
                If device Is Nothing OrElse device.Name <> "Dev" Then Return Failure(DatabaseResponseCode.InvalidDeviceHandle)
                Dim errorClass As ErrorClass
                Dim value As Byte() = FindValue(device, CInt(request.ObjectType), request.ObjectInstance, CInt(request.PropertyIdentifier), request.PropertyArrayIndex, errorClass, Nothing)
                If value Is Nothing Then Return Failure(If(errorClass = ErrorClass.Object, DatabaseResponseCode.ObjectReferenceError, DatabaseResponseCode.PropertyNotFound))
                Return New Braretix.Network.Data.Bacnet.BcpProtocol.Database.ReadPropertySuccessResponse With {.PropertyValue = value}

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
                ' An empty folder does not exist: a LON station says so, a BACnet one answers a file error (as each client expects).
                If files.Count = 0 AndAlso folders.Count = 0 Then Return Failure(If(m_Station.FieldBuses.Contains(FieldBusType.Lon), DatabaseResponseCode.DatabaseDirectoryDoesNotExist, DatabaseResponseCode.FileError))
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
    ''' AllLonDevices copies all the attributes (the LON client asks only for the first ten properties but reads its devices'
    ''' program id, neuron id, addresses and object count).
    ''' </summary>
    Private Shared Function CopyNode(node As XElement, properties As HashSet(Of String), mode As DatabaseTreeBuildMode, depth As Integer) As XElement
        Dim copy As New XElement(node.Name, node.Attributes().Where(Function(x) mode = DatabaseTreeBuildMode.AllLonDevices OrElse properties.Contains(x.Name.LocalName)))
        If depth = 1 Then Return copy
        For Each child As XElement In node.Elements().Where(Function(x) x.Name = "Fol" OrElse x.Name = "Dev")
            copy.Add(CopyNode(child, properties, mode, Math.Max(0, depth - 1)))
        Next
        Return copy
    End Function

End Class

