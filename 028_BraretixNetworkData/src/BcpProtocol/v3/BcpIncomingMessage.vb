' Reads one inbound message from a network stream in two steps: first a fixed 24-byte header,
' which Data.ReadHeader parses to learn the payload length, then that many payload bytes, copied
' into Data.Payload. Execute is the entry point. It turns stream I/O failures into
' BcpConnectionLostException, and a stream that closes partway through a read raises the same
' exception directly.
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices

Namespace BcpProtocol.v3
    Public Class BcpIncomingMessage
        Inherits BcpMessage

        Private Const TransferChunkSize As Integer = 900
        Private Const HeaderSize As Integer = 24

#Region "Internal Routines"
        '-----------------------------------------------------------------------
        '   Name:   Execute
        '   Action: Retrieve the message from the server.
        '-----------------------------------------------------------------------
        Friend Overrides Sub Execute()
            Try
                ReadMessageFromServer()
            Catch ex As IOException
                ' The original IOException is kept as the inner exception, so callers only need to
                ' catch one connection-lost type.
                Throw New BcpConnectionLostException("The connection with the server has been lost.", ex)
            End Try
        End Sub

        Public Sub New(stream As NetworkStream)
            MyBase.New(stream)
        End Sub
#End Region


#Region "Internal Helper Routines"
        Private Sub ReadMessageFromServer()
            Dim bytesRead As Integer
            Dim headerBuffer As Byte() = New Byte(HeaderSize - 1) {}
            Dim buffer As Byte() = New Byte(TransferChunkSize - 1) {}
            Dim dataLength As Integer

            'First, read the header which is 24 bytes
            Dim headerReadBytes = 0
            While headerReadBytes < HeaderSize
                ' Read may return fewer bytes than asked for, so each call asks only for the bytes
                ' still missing, at the matching offset. A return of 0 means the peer closed the
                ' stream.
                bytesRead = Stream.Read(headerBuffer, headerReadBytes, HeaderSize - headerReadBytes)
                If bytesRead = 0 Then
                    Throw New BcpConnectionLostException
                End If
                headerReadBytes += bytesRead
            End While

            'Read the header which allows to know the length of the data load
            Data.ReadHeader(headerBuffer)
            dataLength = Data.DataLength

            'Then read the payload
            Dim alreadyReadBytes = 0
            While alreadyReadBytes < dataLength
                ' Each read is capped at 900 bytes and at what remains, so no byte of a following
                ' message is consumed. For a 2000-byte payload the reads request 900, 900 and then
                ' 200.
                bytesRead = Stream.Read(buffer, 0, Math.Min(TransferChunkSize, dataLength - alreadyReadBytes))
                If bytesRead = 0 Then
                    Throw New BcpConnectionLostException
                End If
                ' Data.Payload must already hold at least dataLength bytes, because each chunk is
                ' copied in at the running offset.
                Array.Copy(buffer, 0, Data.Payload, alreadyReadBytes, bytesRead)
                alreadyReadBytes += bytesRead
            End While
        End Sub


#End Region

    End Class
End Namespace
