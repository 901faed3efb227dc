' These tests check that a GetNetworkTreeRequest survives a round trip through BcpEncoder, a
' BcpTransactionInfo frame and BcpDecoder. They check that ReadHeader rejects a header whose
' declared length is shorter than the header. They also check that a BacnetObjectServer loads its
' network tree through a local relay, which receives the responses from the process started by
' StartBcpStandIn and passes them on in 10-byte writes.
Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding

''' <summary>BCP v3 frames: members encoded by BcpEncoder, framed by BcpTransactionInfo, read back (028), also off a connection that delivers them in pieces.</summary>
Public Class BcpFrameTests

    <Fact>
    Public Sub RequestSurvivesEncodingFramingAndDecoding()
        Dim request As New GetNetworkTreeRequest
        request.BuildMode = DatabaseTreeBuildMode.AllLonDevices
        request.StartPointHandle = "h:12"
        request.PropertiesToInclude.Add("n")
        request.PropertiesToInclude.Add("s")
        request.IncludeLocalDevice = False
        request.Depth = 3

        Dim sent As New BcpTransactionInfo
        ' 258 is 0x0102, so the big-endian sequence number fills bytes 0 to 3 as 0, 0, 1, 2, which
        ' the first assert checks.
        sent.SequenceNumber = 258
        sent.Payload = New BcpEncoder().EncodeObject(request)
        Dim frame = sent.GetBuffer()

        ' 24-byte big-endian header: sequence number, total length, request flag.
        Assert.Equal({0, 0, 1, 2}, frame.Take(4).Select(Function(b) CInt(b)).ToArray())
        ' Bytes 6 and 7 are the low half of the big-endian total length, and that length counts
        ' the header too; reading only two bytes makes this check hold only for frames under 65536
        ' bytes.
        Assert.Equal(frame.Length, frame(7) + 256 * frame(6))

        Dim received As New BcpTransactionInfo
        received.ReadHeader(frame.Take(24).ToArray())
        Assert.Equal(258, received.SequenceNumber)
        Assert.Equal(TransactionType.Request, received.TransactionType)
        ' DataLength is the payload alone: the frame length minus the 24 header bytes.
        Assert.Equal(frame.Length - 24, received.DataLength)

        Dim decoded = CType(New BcpDecoder().DecodeObject(GetType(GetNetworkTreeRequest), frame.Skip(24).ToArray()), GetNetworkTreeRequest)
        Assert.Equal(DatabaseTreeBuildMode.AllLonDevices, decoded.BuildMode)
        Assert.Equal("h:12", decoded.StartPointHandle)
        Assert.Equal({"n", "s"}, decoded.PropertiesToInclude)
        ' VendorIdFilter was never set, yet it decodes as an empty collection that Assert.Empty
        ' accepts.
        Assert.Empty(decoded.VendorIdFilter)
        Assert.False(decoded.IncludeLocalDevice)
        Assert.Equal(3, decoded.Depth)
    End Sub

    <Fact>
    Public Sub HeaderShorterThanItselfIsRejected()
        ' VB array bounds are inclusive, so header(23) is 24 bytes: exactly one header.
        Dim header(23) As Byte
        ' The declared total length of 20 is less than the 24-byte header itself, so ReadHeader
        ' has to throw.
        header(7) = 20
        Assert.Throws(Of BcpTransactionException)(Sub() Call New BcpTransactionInfo().ReadHeader(header))
    End Sub

    <Fact>
    Public Sub FramesWhoseHeaderArrivesInPiecesAreRead()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        ' Between the client and the stand-in: what the stand-in sends goes on 10 bytes at a time, each piece on its own.
        Dim relay As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        relay.Start()
        Dim relayThread As New Threading.Thread(
            Sub()
                Try
                    ' The relay accepts a single client and opens one upstream connection to the
                    ' port set by StartBcpStandIn.
                    Using client = relay.AcceptTcpClient(), upstream As New Net.Sockets.TcpClient("127.0.0.1", port)
                        ' NoDelay stops small writes from being merged, so each 10-byte piece
                        ' tends to leave as its own segment.
                        client.NoDelay = True
                        Dim requests As New Threading.Thread(
                            Sub()
                                Try
                                    ' Requests pass upstream unchanged; the swallowed exception
                                    ' covers either side closing mid-copy.
                                    client.GetStream().CopyTo(upstream.GetStream())
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
                        requests.Start()
                        Dim piece(9) As Byte
                        Do
                            ' Read returns at most 10 bytes, and 0 only once upstream has closed,
                            ' which ends the relay.
                            Dim count = upstream.GetStream().Read(piece, 0, piece.Length)
                            If count = 0 Then Exit Do
                            client.GetStream().Write(piece, 0, count)
                            ' The pause spaces the writes so pieces reach the client separately,
                            ' and a 24-byte header then needs several reads to assemble.
                            Threading.Thread.Sleep(1)
                        Loop
                    End Using
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        relayThread.Start()
        Try
            Using server As New Braretix.Network.Data.Bacnet.BacnetObjectServer() With {.AutoLoadNetworkTree = True}
                ' The server connects to the relay rather than to the upstream port, so every
                ' response is split.
                server.Open(New Net.IPEndPoint(Net.IPAddress.Loopback, DirectCast(relay.LocalEndpoint, Net.IPEndPoint).Port), "admin", "admin")
                Assert.NotNull(server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"))
            End Using
        Finally
            ' Stopping the relay and killing the process in Finally keeps them from outliving a
            ' failed assert.
            relay.Stop()
            standIn.Kill()
        End Try
    End Sub

End Class
