' Holds one transaction (command, sequence number, parameter, data type and payload) and converts
' it to and from frames with a 12- or 24-byte little-endian header chosen by HeaderVersion.
' Incoming frames take two steps: ReadHeader parses the header and sizes Data to the announced
' payload length, then the caller fills Data. Outgoing frames come from GetBuffer, which can
' prefix the payload with a device handle before writing the header in front.
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon.AX.Protocol

Namespace Lon.AX.Protocol.v2
Public Class TransactionInfo

#Region " Fields "

    Private m_Command As TransactionCommand
    Private m_Parameter As Integer
    Private m_DataType As Integer
    Private m_SequenceNumber As Integer
    ''' <summary>
    ''' Starts as an empty array, but the setter accepts Nothing. DataLength and the buffer builders
    ''' count Nothing as zero bytes.
    ''' </summary>
    Private m_Data() As Byte = New Byte() {}
    Private m_HeaderVersion As ProtocolHeaderVersion = ProtocolHeaderVersion.Version24Bytes

#End Region ' Fields

#Region " Properties "

    Public Property Command() As TransactionCommand
        Get
            Return Me.m_Command
        End Get
        Set(ByVal value As TransactionCommand)
            Me.m_Command = value
        End Set
    End Property

    Public Property Parameter() As Integer
        Get
            Return Me.m_Parameter
        End Get
        Set(ByVal value As Integer)
            Me.m_Parameter = value
        End Set
    End Property

    Public Property DataType() As Integer
        Get
            Return Me.m_DataType
        End Get
        Set(ByVal value As Integer)
            Me.m_DataType = value
        End Set
    End Property

    Public Property SequenceNumber() As Integer

        Get
            Return Me.m_SequenceNumber
        End Get
        Set(ByVal value As Integer)
            Me.m_SequenceNumber = value

        End Set
    End Property

    Public Property Data() As Byte()
        Get
            Return Me.m_Data

        End Get
        Set(ByVal value As Byte())
            Me.m_Data = value
        End Set
    End Property

    Public ReadOnly Property DataLength() As Integer
        Get
            If Me.m_Data Is Nothing Then
                Return 0

            Else
                Return Me.m_Data.Length

            End If

        End Get

    End Property

    Public Property HeaderVersion() As ProtocolHeaderVersion
        Get
            Return Me.m_HeaderVersion
        End Get
        Set(ByVal value As ProtocolHeaderVersion)
            Me.m_HeaderVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 for an unrecognised version; for such a version ReadHeader and GetBuffer throw
    ''' instead.
    ''' </summary>
    Public ReadOnly Property HeaderSize() As Integer
        Get
            Select Case Me.m_HeaderVersion
                Case ProtocolHeaderVersion.Version12Bytes
                    Return 12
                Case ProtocolHeaderVersion.Version24Bytes
                    Return 24
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gives the offset of the payload-length field: 10 in the 12-byte layout, where it is an
    ''' Int16, and 12 in the 24-byte layout, where it is an Int32.
    ''' </summary>
    Public ReadOnly Property DataLengthPosition() As Integer
        Get
            Select Case Me.m_HeaderVersion
                Case ProtocolHeaderVersion.Version12Bytes
                    Return 10
                Case ProtocolHeaderVersion.Version24Bytes
                    Return 12
                Case Else
                    Return 0
            End Select
        End Get
    End Property

#End Region ' Properties

#Region " Methods "

    ''' <summary>
    ''' ReDim without Preserve replaces the array with zeroed bytes and drops the old payload. A
    ''' length of 0 makes the upper bound -1, which gives an empty array.
    ''' </summary>
    Public Sub SetDataLength(ByVal length As Integer)
        ReDim Me.m_Data(length - 1)

    End Sub

    Public Sub ReadHeader(ByVal header() As Byte)
        Select Case Me.m_HeaderVersion
            Case ProtocolHeaderVersion.Version12Bytes
                Me.Read12BytesHeader(header)
            Case ProtocolHeaderVersion.Version24Bytes
                Me.Read24BytesHeader(header)
            Case Else
                Throw New InvalidOperationException("The HeaderVersion property is set to an invalid protocol header version.")
        End Select
    End Sub

    ''' <summary>
    ''' The 12-byte layout has the Int16 total frame length at 0, which is not read here. It then
    ''' has Int16 command at 2, sequence at 4, parameter at 6, data type at 8 and payload length at
    ''' 10.
    ''' </summary>
    Public Sub Read12BytesHeader(ByVal header() As Byte)
        Me.m_Command = CType(BinaryConverter.ToInt16(header, 2, Endianness.LittleEndian), TransactionCommand)

        Me.m_SequenceNumber = BinaryConverter.ToInt16(header, 4, Endianness.LittleEndian)

        Me.m_Parameter = BinaryConverter.ToInt16(header, 6, Endianness.LittleEndian)

        Me.m_DataType = BinaryConverter.ToInt16(header, 8, Endianness.LittleEndian)

        ' This is read as a signed Int16, so an announced length of 32768 or more arrives negative
        ' and is rejected.
        Dim messageDataLength As Integer = BinaryConverter.ToInt16(header, 10, Endianness.LittleEndian)
        Me.SetReceivedDataLength(messageDataLength)

    End Sub

    ''' <summary>
    ''' The 24-byte layout has Int32 total length at 0, then Int16 command at 4, sequence at 6,
    ''' parameter at 8 and data type at 10, and Int32 payload length at 12. Bytes 16 to 23 are not
    ''' read, and Get24BytesBuffer leaves them zero.
    ''' </summary>
    Public Sub Read24BytesHeader(ByVal header() As Byte)
        Me.m_Command = CType(BinaryConverter.ToInt16(header, 4, Endianness.LittleEndian), TransactionCommand)

        Me.m_SequenceNumber = BinaryConverter.ToInt16(header, 6, Endianness.LittleEndian)

        Me.m_Parameter = BinaryConverter.ToInt16(header, 8, Endianness.LittleEndian)

        Me.m_DataType = BinaryConverter.ToInt16(header, 10, Endianness.LittleEndian)

        Dim messageDataLength As Integer = BinaryConverter.ToInt32(header, 12, Endianness.LittleEndian)
        Me.SetReceivedDataLength(messageDataLength)

    End Sub

    Private Sub SetReceivedDataLength(ByVal length As Integer)
        ' A zero length is allowed and yields an empty payload; only negative values from the wire
        ' are rejected.
        If length < 0 Then
            Throw New TransactionException("The protocol header contains an invalid data length.")
        End If
        Me.SetDataLength(length)
    End Sub

    ''' <summary>
    ''' The device handle is folded into the payload first, so both length fields in the header
    ''' include the handle prefix.
    ''' </summary>
    Public Function GetBuffer(ByVal deviceHandle As String) As Byte()
        Dim dataToSend() As Byte = Me.GetDataBuffer(deviceHandle)

        Select Case Me.m_HeaderVersion
            Case ProtocolHeaderVersion.Version12Bytes
                Return Me.Get12BytesBuffer(dataToSend)
            Case ProtocolHeaderVersion.Version24Bytes
                Return Me.Get24BytesBuffer(dataToSend)
            Case Else
                Throw New InvalidOperationException("The HeaderVersion property is set to an invalid protocol header version.")
        End Select
    End Function

    Private Function GetDataBuffer(ByVal deviceHandle As String) As Byte()
        ' With no handle the payload goes out unprefixed. The same array reference, or Nothing, is
        ' returned.
        If String.IsNullOrEmpty(deviceHandle) Then
            Return Me.m_Data
        End If

        Dim dataToSend() As Byte
        Dim dataToSendLength As Integer
        If Me.m_Data IsNot Nothing Then
            dataToSendLength = Me.m_Data.Length

        End If

        Dim deviceNameBuffer() As Byte = System.Text.Encoding.ASCII.GetBytes(deviceHandle)
        Dim deviceNameLength As Integer = deviceNameBuffer.Length
        ' ReDim takes an upper bound, so the buffer length is 2 + name + data. For example, handle
        ' "AB" with 3 data bytes gives upper bound 6 and a 7-byte buffer: bytes 0–1 hold the name
        ' length 2, bytes 2–3 the name, and bytes 4–6 the data.
        ReDim dataToSend(0 + 1 + deviceNameLength + dataToSendLength)

        BinaryConverter.PutBytes(CShort(deviceNameLength), dataToSend, 0, Endianness.LittleEndian)
        Array.Copy(deviceNameBuffer, 0, dataToSend, 2, deviceNameLength)

        If Me.m_Data IsNot Nothing Then
            Array.Copy(Me.m_Data, 0, dataToSend, 2 + deviceNameLength, dataToSendLength)
        End If

        Return dataToSend
    End Function

    Public Function Get12BytesBuffer(ByVal dataToSend() As Byte) As Byte()
        Const headerLength As Integer = 12

        Dim dataToSendLength As Integer

        Dim messageLength As Integer = headerLength
        If dataToSend IsNot Nothing Then
            dataToSendLength = dataToSend.Length
            messageLength += dataToSendLength

        End If

        ' For example, a 7-byte payload gives messageLength 19. Offset 0 then holds 19, the whole
        ' frame, and offset 10 holds 7, the payload only.
        Dim buffer(0 To messageLength - 1) As Byte

        ' The total length is narrowed to Int16 here, so this layout only carries frames whose
        ' length fits in 16 bits.
        BinaryConverter.PutBytes(CShort(messageLength), buffer, 0, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_Command), buffer, 2, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_SequenceNumber), buffer, 4, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_Parameter), buffer, 6, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_DataType), buffer, 8, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(dataToSendLength), buffer, 10, Endianness.LittleEndian)

        If dataToSend IsNot Nothing Then
            Array.Copy(dataToSend, 0, buffer, headerLength, dataToSendLength)

        End If

        Return buffer
    End Function

    Public Function Get24BytesBuffer(ByVal dataToSend() As Byte) As Byte()
        Const headerLength As Integer = 24

        Dim dataToSendLength As Integer

        Dim messageLength As Integer = headerLength
        If dataToSend IsNot Nothing Then
            dataToSendLength = dataToSend.Length
            messageLength += dataToSendLength

        End If

        Dim buffer(0 To messageLength - 1) As Byte

        ' Both length fields are Int32 in this layout. A 7-byte payload gives 31 at offset 0 and 7
        ' at offset 12.
        BinaryConverter.PutBytes(messageLength, buffer, 0, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_Command), buffer, 4, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_SequenceNumber), buffer, 6, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_Parameter), buffer, 8, Endianness.LittleEndian)

        BinaryConverter.PutBytes(CShort(Me.m_DataType), buffer, 10, Endianness.LittleEndian)

        BinaryConverter.PutBytes(dataToSendLength, buffer, 12, Endianness.LittleEndian)

        If dataToSend IsNot Nothing Then
            Array.Copy(dataToSend, 0, buffer, headerLength, dataToSendLength)

        End If

        Return buffer
    End Function

#End Region ' Methods

End Class
End Namespace
