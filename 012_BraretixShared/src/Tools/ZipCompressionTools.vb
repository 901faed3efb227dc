' Packs and unpacks zip archives with two libraries: System.IO.Compression's ZipArchive writes
' named streams, and SharpZipLib reads, tests, extracts and zips files and folders from disk.
' Callers pass entries in and get them back as IZipEntry objects, here the ZipEntry class below,
' which pairs a name with a stream. DecompressStreams first checks the two-byte signature with
' ValidateZipStream, which rewinds the stream, and only then parses the archive. ZipFiles walks
' files and folders recursively through CompressFolder and CompressFile and names each entry by
' its path relative to a base directory.
Imports System.IO.Compression
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports Braretix.Shared.Runtime

Namespace Tools
    ''' <summary>
    ''' Provides a collection of utilities to work with Zip format.
    ''' </summary>
    Public NotInheritable Class ZipCompressionTools
        ' Zip file management : https://msdn.microsoft.com/en-us/magazine/mt712503.aspx
        Private Const MinimumSize As Integer = (&HFFF)
        ''' <summary>
        ''' Buffer length of 4096 bytes, used by both CompressStreams and CompressFile to copy data
        ''' in chunks.
        ''' </summary>
        Public Const OptimumSize As Integer = (&H1000)

        Public Const DefaultCompressionLevel As CompressionLevel = CompressionLevel.Optimal

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Compress a given stream to a zip file.
        ''' </summary>
        ''' <param name="stream">The stream to compress.</param>
        ''' <param name="outputStream">The resulting compressed stream.</param>
        ''' <param name="entryName">The name of the zip entry for the input stream.</param>
        Public Shared Sub CompressStream(stream As Stream, outputStream As Stream, entryName As String)
            Dim streams As List(Of IZipEntry)

            streams = New List(Of IZipEntry)()
            ' The single stream is wrapped in a one-item list so that all writing goes through
            ' CompressStreams.
            streams.Add(New ZipEntry(entryName, stream))


            CompressStreams(streams, outputStream, CompressionLevel.Optimal)
        End Sub

        ''' <summary>
        ''' Compress a given stream to a zip file.
        ''' </summary>
        ''' <param name="stream">The stream to compress.</param>
        ''' <param name="outputStream">The resulting compressed stream.</param>
        ''' <param name="entryName">The name of the zip entry for the input stream.</param>
        ''' <param name="compressionLevel">The level of compression to use.</param>
        Public Shared Sub CompressStream(stream As Stream, outputStream As Stream, entryName As String, compressionLevel As CompressionLevel)
            Dim streams As List(Of IZipEntry)

            streams = New List(Of IZipEntry)()
            streams.Add(New ZipEntry(entryName, stream))

            CompressStreams(streams, outputStream, compressionLevel)

        End Sub



        ''' <summary>
        ''' Compress a given list of streams to a zip file.
        ''' </summary>
        ''' <param name="entries">The list of entries to compress.</param>
        ''' <param name="outputStream">The resulting compressed stream.</param>
        Public Shared Sub CompressStreams(entries As List(Of IZipEntry), outputStream As Stream)
            CompressStreams(entries, outputStream, CompressionLevel.Optimal)
        End Sub

        Public Shared Sub CompressStreams(entries As List(Of IZipEntry), outputStream As Stream, compressionLevel As CompressionLevel)
            Dim buffer As Byte()
            Dim bufferLength As Integer
            Dim entryStream As Stream

            ' leaveOpen is True, so disposing the archive writes the zip directory but leaves
            ' outputStream open for the caller. Its position is left at the end of the written
            ' data, not rewound.
            Using zip As ZipArchive = New ZipArchive(outputStream, ZipArchiveMode.Create, True)
                buffer = New Byte(OptimumSize - 1) {}

                For Each sourceEntry As IZipEntry In entries
                    ' ZipArchive in Create mode allows only one entry stream open at a time, so
                    ' each entry is closed before the next CreateEntry call.
                    entryStream = zip.CreateEntry(sourceEntry.Name, compressionLevel).Open()

                    ' A source that cannot seek is read from its current position, so its earlier
                    ' reads are not included.
                    If sourceEntry.Stream.CanSeek Then sourceEntry.Stream.Seek(0, SeekOrigin.Begin)

                    ' The last Read returns 0 and writes nothing, which ends the loop. An empty
                    ' source gives an empty entry.
                    Do
                        bufferLength = sourceEntry.Stream.Read(buffer, 0, buffer.Length)

                        entryStream.Write(buffer, 0, bufferLength)
                    Loop Until bufferLength = 0

                    entryStream.Close()
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Decompress a given zipped stream.
        ''' </summary>
        ''' <param name="stream">The zipped stream to decompress.</param>
        Public Shared Function DecompressStreams(ByVal stream As Stream) As List(Of IZipEntry)
            Dim entries As List(Of IZipEntry)
            Dim zip As ICSharpCode.SharpZipLib.Zip.ZipFile

            ' The signature check runs before parsing and also rewinds the stream to position 0,
            ' where ZipFile expects to read.
            If Not ValidateZipStream(stream) Then Throw New ZipException("The stream is not in valid zip format")

            entries = New List(Of IZipEntry)()

            zip = New ICSharpCode.SharpZipLib.Zip.ZipFile(stream)
            ' The ZipFile must not close the caller's stream. The returned entry streams read from
            ' it, so it has to stay open while they are used.
            zip.IsStreamOwner = False

            For Each archiveEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry In zip
                ' Entry names are kept exactly as stored in the archive, folder parts included.
                entries.Add(New ZipEntry(archiveEntry.Name, zip.GetInputStream(archiveEntry)))
            Next

            Return entries
        End Function

        Public Shared Function CleanName(ByVal name As String) As String
            ' SharpZipLib turns the path into zip entry form: forward slashes, with no drive or
            ' leading slash.
            Return ICSharpCode.SharpZipLib.Zip.ZipEntry.CleanName(name)
        End Function

        Public Shared Function TestZipFormat(ByVal stream As Stream) As Boolean
            Return TestZipFormat(stream, False)
        End Function

        ''' <summary>
        ''' With testData True, SharpZipLib also checks each entry's data. With False, it checks
        ''' only the archive structure. Only a ZipException is logged and turned into False; other
        ''' exceptions reach the caller.
        ''' </summary>
        Public Shared Function TestZipFormat(ByVal stream As Stream, testData As Boolean) As Boolean

            Try
                Using zip As ICSharpCode.SharpZipLib.Zip.ZipFile = New ICSharpCode.SharpZipLib.Zip.ZipFile(stream)
                    zip.IsStreamOwner = False
                    Return zip.TestArchive(testData)
                End Using
            Catch ex As ZipException
                ErrorManager.LogError(ex)
                Return False
            End Try

        End Function

        Public Shared Function ValidateZipStream(ByVal stream As Stream) As Boolean
            Dim signature As Boolean

            stream.Seek(0, SeekOrigin.Begin)

            ' Zip archives start with the bytes 0x50 0x4B ("PK"). A stream shorter than two bytes
            ' gets -1 from ReadByte, so it gives False. The stream must be seekable because it is
            ' rewound in both cases.
            If stream.ReadByte() <> &H50 OrElse stream.ReadByte() <> &H4B Then
                signature = False
            Else
                signature = True
            End If
            stream.Seek(0, SeekOrigin.Begin)

            Return signature

        End Function


        Public Shared Function IsValidZipFile(ByVal path As String) As Boolean
            Dim valid As Boolean

            ' The file is opened read-only and closed once the format test returns.
            Using fileStream As FileStream = New FileStream(path, FileMode.Open, FileAccess.Read)
                valid = TestZipFormat(fileStream)
            End Using
            Return valid
        End Function

        Public Shared Function ReadStreamContent(ByVal stream As Stream) As Byte()
            Dim content As Byte()

            Using ms = New MemoryStream()
                ' Copies from the stream's current position onward. The stream is not rewound
                ' first.
                stream.CopyTo(ms)
                content = ms.ToArray()
            End Using

            Return content
        End Function

        Public Shared Sub ExtractZipFile(ByVal zipFilename As String, ByVal destinationFolder As String)
            Dim fastZip As FastZip

            fastZip = New FastZip()
            ' No file filter is passed to FastZip.
            fastZip.ExtractZip(zipFilename, destinationFolder, Nothing)
        End Sub

        Public Shared Sub ZipFiles(ByVal zipFileName As String, ByVal ParamArray elements() As String)
            ' In SharpZipLib, level 0 stores entries without compression.
            ZipFiles(zipFileName, 0, False, elements)
        End Sub

        Public Shared Sub ZipFiles(ByVal zipFileName As String, ByVal compressionLevel As Integer, ByVal createEntryForSingleDirectory As Boolean, ByVal ParamArray elements() As String)
            Using fileStream = New FileStream(zipFileName, FileMode.Create)
                Using zipStream As ZipOutputStream = New ZipOutputStream(fileStream)

                    zipStream.SetLevel(compressionLevel)

                    For Each elem In elements
                        ' Any element that is not an existing file is treated as a folder. A file
                        ' gets its own directory as base, so its entry is just its file name.
                        If File.Exists(elem) Then
                            CompressFile(elem, zipStream, Path.GetDirectoryName(elem))
                        Else
                            ' A lone folder uses itself as the base, so its contents sit at the
                            ' archive root. Example: for "C:\data", the file "C:\data\a.txt"
                            ' becomes "a.txt". Otherwise the base is the parent "C:\", which gives
                            ' "data/a.txt".
                            If Not createEntryForSingleDirectory AndAlso elements.Length = 1 Then
                                CompressFolder(elem, zipStream, elem)
                            Else
                                CompressFolder(elem, zipStream, Path.GetDirectoryName(elem))
                            End If
                        End If

                    Next

                    ' zipOutputStream is automatically closed by ZipOutputStream.Dispose()
                End Using
            End Using
        End Sub

        Private Shared Sub CompressFolder(ByVal path As String, ByVal zipStream As ZipOutputStream, ByVal basePath As String)
            ' Files are added before subfolders. Recursion keeps the same basePath, so nested
            ' entries keep their relative paths. Empty folders produce no entry.
            Dim files = Directory.GetFiles(path)

            For Each file In files
                CompressFile(file, zipStream, basePath)
            Next

            Dim folders = Directory.GetDirectories(path)

            For Each basicFolder In folders
                CompressFolder(basicFolder, zipStream, basePath)
            Next

        End Sub

        Private Shared Sub CompressFile(ByVal filename As String, ByVal zipStream As ZipOutputStream, ByVal basePath As String)
            Dim fileInfo As FileInfo = New FileInfo(filename)
            Dim entryName As String

            ' basePath must be a prefix of filename. Its characters are cut off and CleanName
            ' drops the leading separator, so "C:\data\a.txt" with base "C:\data" gives "a.txt".
            entryName = CleanName(filename.Remove(0, basePath.Length))
            Dim entry As ICSharpCode.SharpZipLib.Zip.ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(entryName)
            ' Timestamp and size are set before PutNextEntry, which writes the entry header.
            entry.DateTime = fileInfo.LastWriteTime
            entry.Size = fileInfo.Length

            zipStream.PutNextEntry(entry)

            Dim buffer(OptimumSize - 1) As Byte

            Using fs = New FileStream(filename, FileMode.Open, FileAccess.Read)
                ' Using StreamUtils to copy stream
                ' SharpZipLib provides StreamUtils which has copy function.
                ' Read and write file stream to zip stream
                ICSharpCode.SharpZipLib.Core.StreamUtils.Copy(fs, zipStream, buffer)
            End Using
            ' Finishes this entry's data so that the next PutNextEntry starts a new one.
            zipStream.CloseEntry()
        End Sub

    End Class

    ''' <summary>
    ''' Plain pair of a name and a stream; it never closes or disposes the stream. Its name matches
    ''' SharpZipLib's ZipEntry, which is why this file refers to that type by its full name.
    ''' </summary>
    Public Class ZipEntry
        Implements IZipEntry

        Private m_EntryName As String
        Private m_Stream As Stream
        Public ReadOnly Property Name As String Implements IZipEntry.Name
            Get
                Return m_EntryName
            End Get
        End Property

        Public ReadOnly Property Stream As Stream Implements IZipEntry.Stream
            Get
                Return m_Stream
            End Get
        End Property

        Public Sub New(ByVal entryName As String, ByVal stream As Stream)
            m_EntryName = entryName
            m_Stream = stream
        End Sub
    End Class
End Namespace
