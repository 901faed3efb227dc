Imports System.IO.Compression
Imports System.IO

Namespace Tools
    ''' <summary>
    ''' Provides simple tools to work with compressed streams.
    ''' </summary>
    Public NotInheritable Class CompressionTools
        ' Zip file management : https://msdn.microsoft.com/en-us/magazine/mt712503.aspx

#Region " Constructor "

        Private Sub New()
        End Sub

#End Region

#Region " Public methods "

        ''' <summary>
        ''' Compress a given stream to a zip file.
        ''' </summary>
        ''' <param name="inputStream">The stream to compress.</param>
        ''' <param name="outputStream">The resulting compressed stream.</param>
        Public Shared Sub CompressStreamToZip(ByVal inputStream As Stream, ByVal outputStream As Stream)
            Dim buffer(1023) As Byte
            Dim bufferLength As Integer

            ' Writes raw Deflate data with no zip headers or entry names. The input must be
            ' seekable and is always read from its start.
            inputStream.Seek(0, SeekOrigin.Begin)

            ' Passing True leaves outputStream open after disposal. The final compressed block is
            ' written only when the DeflateStream is disposed, so the rewind must stay after End
            ' Using.
            Using compressionStream As DeflateStream = New DeflateStream(outputStream, CompressionMode.Compress, True)
                Do
                    bufferLength = inputStream.Read(buffer, 0, 1024)
                    compressionStream.Write(buffer, 0, bufferLength)
                Loop Until bufferLength = 0

            End Using

            outputStream.Seek(0, SeekOrigin.Begin)

        End Sub

        ''' <summary>
        ''' Decompress a given zipped stream.
        ''' </summary>
        ''' <param name="zippedStream">The zipped stream to decompress.</param>
        ''' <param name="outputStream">The resulting decompressed stream.</param>
        Public Shared Sub DecompressZippedStream(ByVal zippedStream As Stream, ByVal outputStream As Stream)
            Dim buffer(1023) As Byte
            Dim bufferLength As Integer

            ' zippedStream must be seekable and must hold raw Deflate data, as written by
            ' CompressStreamToZip.
            zippedStream.Seek(0, SeekOrigin.Begin)

            Using decompressionStream As DeflateStream = New DeflateStream(zippedStream, CompressionMode.Decompress, True)
                Do
                    bufferLength = decompressionStream.Read(buffer, 0, 1024)
                    outputStream.Write(buffer, 0, bufferLength)
                Loop Until bufferLength = 0

            End Using

            ' outputStream is rewound so the caller can read the result from the start.
            outputStream.Seek(0, SeekOrigin.Begin)

        End Sub

        ''' <summary>
        ''' Validate whether the given stream is in deflate format
        ''' </summary>
        ''' <param name="stream">The stream to validate.</param>
        ''' <returns>True if the stream is in deflate format; false otherwise</returns>
        Public Shared Function ValidateDeflateStream(stream As Stream) As Boolean
            Dim magic As Boolean

            stream.Seek(0, SeekOrigin.Begin)

            ' Only the first two bytes are compared. ReadByte returns -1 on an empty stream, so
            ' that case fails. The stream is rewound before and after, so the check leaves its
            ' position at 0.
            If stream.ReadByte() <> &HED OrElse stream.ReadByte() <> &HBD Then
                magic = False
            Else
                magic = True
            End If

            stream.Seek(0, SeekOrigin.Begin)

            Return magic

        End Function

#End Region


    End Class
End Namespace
