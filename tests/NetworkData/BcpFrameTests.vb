Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding

''' <summary>BCP v3 frames: members encoded by BcpEncoder, framed by BcpTransactionInfo, read back (028).</summary>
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
        sent.SequenceNumber = 258
        sent.Payload = New BcpEncoder().EncodeObject(request)
        Dim frame = sent.GetBuffer()

        ' 24-byte big-endian header: sequence number, total length, request flag.
        Assert.Equal({0, 0, 1, 2}, frame.Take(4).Select(Function(b) CInt(b)).ToArray())
        Assert.Equal(frame.Length, frame(7) + 256 * frame(6))

        Dim received As New BcpTransactionInfo
        received.ReadHeader(frame.Take(24).ToArray())
        Assert.Equal(258, received.SequenceNumber)
        Assert.Equal(TransactionType.Request, received.TransactionType)
        Assert.Equal(frame.Length - 24, received.DataLength)

        Dim decoded = CType(New BcpDecoder().DecodeObject(GetType(GetNetworkTreeRequest), frame.Skip(24).ToArray()), GetNetworkTreeRequest)
        Assert.Equal(DatabaseTreeBuildMode.AllLonDevices, decoded.BuildMode)
        Assert.Equal("h:12", decoded.StartPointHandle)
        Assert.Equal({"n", "s"}, decoded.PropertiesToInclude)
        Assert.Empty(decoded.VendorIdFilter)
        Assert.False(decoded.IncludeLocalDevice)
        Assert.Equal(3, decoded.Depth)
    End Sub

    <Fact>
    Public Sub HeaderShorterThanItselfIsRejected()
        Dim header(23) As Byte
        header(7) = 20
        Assert.Throws(Of BcpTransactionException)(Sub() Call New BcpTransactionInfo().ReadHeader(header))
    End Sub

End Class
