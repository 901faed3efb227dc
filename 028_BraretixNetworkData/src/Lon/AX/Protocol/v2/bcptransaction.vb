' Sends one request over a network stream and reads its reply. The constructor stores the sequence
' number and the stream, and callers then fill DataToSend before calling Execute. Execute builds
' the request buffer, writes it, reads a fixed-size header and then the payload into ReceivedData,
' and checks the reply's sequence number. Reads and writes go only through the stream passed to
' the constructor.
Imports System.IO
Imports System.Net.Sockets

Namespace Lon.AX.Protocol.v2
''' <summary>
''' Provides a class that represents the BCoS protocol format.
''' </summary>
Partial Public Class BcpTransaction

    ''' <summary>
    ''' Upper bound for one payload Read call; when fewer bytes remain, only that many are
    ''' requested.
    ''' </summary>
    Private Const TransferChunkSize As Integer = 4096 '4KB
    ''' <summary>
    ''' Added to the base data type when the request carries the device handle, so a base type of 5
    ''' is sent as 105.
    ''' </summary>
    Private Const ExtendedDataTypeOffset As Integer = 100

    Private m_DataToSend As TransactionInfo
    Private m_ReceivedData As TransactionInfo

    Private m_Stream As NetworkStream
    Private m_Device As AXDevice

    Public ReadOnly Property DataToSend As TransactionInfo
        Get
            Return m_DataToSend
        End Get
    End Property

    Public ReadOnly Property ReceivedData As TransactionInfo
        Get
            Return m_ReceivedData
        End Get
    End Property

    Public Property Device As AXDevice
        Get
            Return m_Device
        End Get
        Set(value As AXDevice)
            m_Device = value
        End Set
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BcpTransaction"/> class by using a specific sequence number, request .
    ''' </summary>
    Public Sub New(sequenceNumber As Integer, stream As NetworkStream)
        m_DataToSend = New TransactionInfo
        m_DataToSend.SequenceNumber = sequenceNumber
        m_Stream = stream
    End Sub

    Public Sub Execute()
        ' Locking on the type object serializes Execute across all instances, so one request and
        ' its reply are not interleaved with another transaction's bytes.
        SyncLock GetType(BcpTransaction)
            Dim buffer As Byte() = GetTransactionBuffer()
            Try
                ' ReadResponse already turns its IOExceptions into TransactionException, and those
                ' pass through this Catch unchanged.
                m_Stream.Write(buffer, 0, buffer.Length)
                ReadResponse()
            Catch ex As IOException
                Throw New TransactionException("An error occurred when writing data.", ex)
            End Try
        End SyncLock
    End Sub

    Private Function GetTransactionBuffer() As Byte()
        Dim buffer() As Byte
        ' If the command's enum field has no TransactionAttribute, a default one with AllowHandle
        ' False is returned, so the plain branch is taken.
        Dim transactionAttributeInfo As TransactionAttribute = TransactionAttribute.FromTransactionCommand(m_DataToSend.Command)

        ' The handle is sent only when all four hold. The DirectCasts throw if the device's object
        ' server or its communication layer is of another type.
        If m_Device IsNot Nothing AndAlso
            DirectCast(DirectCast(m_Device.ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).AllowDeviceHandle AndAlso
            transactionAttributeInfo.AllowHandle AndAlso
            Not String.IsNullOrEmpty(m_Device.Handle) Then

            m_DataToSend.DataType = CInt(transactionAttributeInfo.BaseDataType) + ExtendedDataTypeOffset
            buffer = m_DataToSend.GetBuffer(m_Device.Handle)
        Else
            m_DataToSend.DataType = CInt(transactionAttributeInfo.BaseDataType)
            buffer = m_DataToSend.GetBuffer(Nothing)
        End If

        Return buffer
    End Function

    Private Sub ReadResponse()
        Dim totalReceivedBytes As Integer = 0
        Dim receivedBytes As Integer

        Dim readBuffer As Byte() = New Byte(m_DataToSend.HeaderSize - 1) {}
        Dim chunkBuffer As Byte() = New Byte(TransferChunkSize - 1) {}
        Dim payloadSize As Integer

        m_ReceivedData = New TransactionInfo
        m_ReceivedData.HeaderVersion = m_DataToSend.HeaderVersion
        Try
            Dim headerBytes As Integer = 0
            ' Read can return fewer bytes than asked, so it loops until the header is full. A
            ' return of 0 means the peer closed the connection.
            While headerBytes < m_DataToSend.HeaderSize
                receivedBytes = m_Stream.Read(readBuffer, headerBytes, m_DataToSend.HeaderSize - headerBytes)
                If receivedBytes <= 0 Then
                    Throw New EndOfStreamException("The connection was closed before the response header was received.")
                End If
                headerBytes += receivedBytes
            End While
            m_ReceivedData.ReadHeader(readBuffer)
            payloadSize = m_ReceivedData.DataLength

            ' The payload is copied into the Data array that ReadHeader leaves on the reply.
            ' Negative lengths, and lengths that do not fit that array, are rejected.
            If payloadSize < 0 OrElse (payloadSize > 0 AndAlso (m_ReceivedData.Data Is Nothing OrElse payloadSize > m_ReceivedData.Data.Length)) Then
                Throw New TransactionException(String.Format("Invalid response data length: {0}", payloadSize))
            End If

            While totalReceivedBytes < payloadSize
                'Read by chucks of 4Kb
                receivedBytes = m_Stream.Read(chunkBuffer, 0, Math.Min(TransferChunkSize, payloadSize - totalReceivedBytes))
                If receivedBytes <= 0 Then
                    Throw New EndOfStreamException("The connection was closed before the response data was received.")
                End If
                Array.Copy(chunkBuffer, 0, m_ReceivedData.Data, totalReceivedBytes, receivedBytes)
                totalReceivedBytes += receivedBytes
            End While
        Catch ex As IOException
            ' EndOfStreamException derives from IOException, so early connection closes are also
            ' logged and wrapped here.
            [Shared].Runtime.ErrorManager.LogErrorBackgroundOnly(ex)
            Throw New TransactionException("An error occurred while reading response from the server.", ex)
        End Try

        ' The check runs only after the whole payload is consumed, so the stream is left at the
        ' next message boundary even on a mismatch.
        If m_DataToSend.SequenceNumber <> m_ReceivedData.SequenceNumber Then
            Throw New TransactionException(String.Format("Invalid sequence number. Expected: {0}, Received: {1}", m_DataToSend.SequenceNumber, m_ReceivedData.SequenceNumber))
        End If
    End Sub

End Class
End Namespace
