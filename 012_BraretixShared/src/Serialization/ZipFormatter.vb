Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools
Imports NLog
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Xml
Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib.Core
Namespace Serialization
''' <summary>
''' Used to substitute the <see cref="BinaryFormatter"/> or <see cref="SoapFormatter"/> in the case we
''' want to serialize it in a .zip container format for space saving.
''' </summary>
Public Class ZipFormatter
    Implements IFormatter, IDisposable
#Region "Fields"
    Private m_ExternalEntries As New List(Of IZipEntry)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the entry name of the main serialized <see cref="Stream"/> for the <see cref="ZipFormatter.Serialize(Stream, Object)"/> operation.
    ''' </summary>
    ''' <value>The entry name used by main serialized object.</value>
    ''' <returns>The name of the entry used by the main stream after calling <see cref="ZipFormatter.Serialize(Stream, Object)"/>.</returns>
    Public Property MainEntryName As String

    ''' <summary>
    ''' Gets or sets the formatter to substitute with.
    ''' </summary>
    ''' <value>The formatter to use for formatting the serialized stream.</value>
    ''' <returns>A <see cref="IFormatter"/> currently used for the serialization process.</returns>
    Public Property Formatter As IFormatter
    ''' <summary>
    ''' Gets or sets the compression level to use with the serialized stream.
    ''' </summary>
    ''' <value>A <see cref="System.IO.Compression.CompressionLevel"/> describing the compression level.</value>
    ''' <returns>A <see cref="System.IO.Compression.CompressionLevel"/> currently used to compress the serialized stream.</returns>
    Public Property CompressionLevel As CompressionLevel
    Private ReadOnly Property XmlFormatter As XmlFormatter
        Get
            Return TryCast(Formatter, XmlFormatter)
        End Get
    End Property
    Public Property Binder As System.Runtime.Serialization.SerializationBinder Implements System.Runtime.Serialization.IFormatter.Binder
        Get
            Return Me.Formatter.Binder
        End Get
        Set(value As System.Runtime.Serialization.SerializationBinder)
            Me.Formatter.Binder = value
        End Set
    End Property
    Public Property Context As System.Runtime.Serialization.StreamingContext Implements System.Runtime.Serialization.IFormatter.Context
        Get
            Return Me.Formatter.Context
        End Get
        Set(value As System.Runtime.Serialization.StreamingContext)
            Me.Formatter.Context = value
        End Set
    End Property
    Public Property SurrogateSelector As System.Runtime.Serialization.ISurrogateSelector Implements System.Runtime.Serialization.IFormatter.SurrogateSelector
        Get
            Return Me.Formatter.SurrogateSelector
        End Get
        Set(value As System.Runtime.Serialization.ISurrogateSelector)
            Me.Formatter.SurrogateSelector = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the logger used for trace information logging.
    ''' </summary>
    Protected Property Logger As Logger
    ''' <summary>
    ''' Gets a <see cref="List(Of T)"/> of <see cref="IZipEntry"/> describing the list of external entries
    ''' attached to the .zip container proceeded by <see cref="ZipFormatter.Serialize"/>.
    ''' </summary>
    Public ReadOnly Property ExternalEntries As List(Of IZipEntry)
        Get
            Return Me.m_ExternalEntries
        End Get
    End Property
#End Region

    Public Sub New(formatter As IFormatter)
        Me.Logger = LogManager.GetLogger("Serialization.Zip")
        Me.Formatter = formatter
        If Me.XmlFormatter IsNot Nothing OrElse TypeOf formatter Is SoapFormatter Then
            Me.MainEntryName = "Main.xml"
        Else
            Me.MainEntryName = "Main"
        End If
        Me.CompressionLevel = CompressionLevel.Optimal
    End Sub
    Public Sub New(formatter As IFormatter, mainEntryName As String)
        Me.New(formatter)
        Me.MainEntryName = mainEntryName
    End Sub
    Public Sub New(formatter As IFormatter, compressionLevel As CompressionLevel)
        Me.New(formatter)
        Me.CompressionLevel = compressionLevel
    End Sub
    Public Sub New(formatter As IFormatter, mainEntryName As String, compressionLevel As CompressionLevel)
        Me.New(formatter, mainEntryName)
        Me.CompressionLevel = compressionLevel
    End Sub

    ''' <summary>
    ''' Proceeds with the serialization of the specified graph in a .zip container formating and compression.
    ''' </summary>
    Public Sub Serialize(outputStream As Stream, graph As Object) Implements IFormatter.Serialize
        Dim localEntries As New List(Of ZipEntry)()
        Dim mainStream As Stream = New MemoryStream()

        Me.LogSerializationDetails()
        If Me.XmlFormatter IsNot Nothing AndAlso Me.XmlFormatter.OuterEntries IsNot Nothing Then
            Me.Logger.Trace("Clearing outer entries of a previous serialization")
            Me.XmlFormatter.OuterEntries.Clear()
        End If
        Me.Logger.Debug("Serializing Stream...")
        Me.Formatter.Serialize(mainStream, graph)
        Me.Logger.Trace("Adding main stream as outer entry {0}", Me.MainEntryName)
        localEntries.Add(New ZipEntry(Me.MainEntryName, mainStream))
        If Me.XmlFormatter IsNot Nothing AndAlso Me.XmlFormatter.OuterEntries IsNot Nothing Then
            Me.Logger.Trace("Adding {0} outer entries", Me.XmlFormatter.OuterEntries.Count)
            localEntries.AddRange(Me.XmlFormatter.OuterEntries)
        End If
        Me.Logger.Debug("Adding {0} external entries", Me.ExternalEntries.Count)
        Dim allEntries As New List(Of IZipEntry)(Me.ExternalEntries)
        allEntries.AddRange(localEntries.ConvertAll(Function(x) DirectCast(x, IZipEntry)))
        Me.Logger.Debug("Compressing Serialized Stream...")
        ZipCompressionTools.CompressStreams(allEntries, outputStream, Me.CompressionLevel)
        mainStream.Dispose()
        Me.Logger.Debug("Zip Serialization done.")
    End Sub
    ''' <summary>
    ''' Proceeds with the deserialization of the specified graph in a .zip container formating and compression.
    ''' </summary>
    Public Function Deserialize(zipStream As Stream) As Object Implements IFormatter.Deserialize
        '' Decompresses the serialized stream into a stream
        Dim streams As List(Of IZipEntry)
        Dim frame As Object
        Dim mainStream As Stream = Nothing
        Me.Logger.Debug("Decompressing Serialized Stream...")
        streams = ZipCompressionTools.DecompressStreams(zipStream)
        Me.LogFormattingDetails()
        Dim entries As List(Of ZipEntry)
        If Me.XmlFormatter IsNot Nothing AndAlso Me.XmlFormatter.OuterEntries IsNot Nothing Then
            Me.Logger.Trace("Clearing unused outer entries")
            Me.XmlFormatter.OuterEntries.Clear()
        End If
        entries = streams.ConvertAll(Function(x) New ZipEntry(x.Name, x.Stream))
        Me.Logger.Trace("Extracting main stream {0}", Me.MainEntryName)
        mainStream = XmlSerializationTools.FindOuterEntry(Me.MainEntryName, entries).Stream
        If Me.XmlFormatter IsNot Nothing AndAlso Me.XmlFormatter.OuterEntries IsNot Nothing Then
            For Each e As ZipEntry In entries
                If e.Name <> Me.MainEntryName Then
                    Dim externalStream As New MemoryStream()
                    Me.Logger.Trace("Build outer entry {0}", e.Name)
                    StreamUtils.Copy(e.Stream, externalStream, New Byte(4096) {})
                    externalStream.Position = 0
                    Dim outerEntry As New ZipEntry(e.Name, externalStream)
                    Me.XmlFormatter.OuterEntries.Add(outerEntry)
                    Me.ExternalEntries.Add(outerEntry)
                End If
            Next
        End If
        Me.Logger.Debug("Deserializing Main Stream...")
        Using mainStream
            frame = Me.Formatter.Deserialize(mainStream)
        End Using
        Me.Logger.Debug("Zip Deserialization done.")
        Return frame
    End Function
#Region "Logging"
    Private Sub LogSerializationDetails()
        Me.LogFormattingDetails()
        Me.Logger.Trace("Using {0} as compression level", Me.CompressionLevel)
    End Sub
    Private Sub LogFormattingDetails()
        If Me.XmlFormatter IsNot Nothing Then
            Me.Logger.Debug("Using custom Xml formatting method")
            If Me.XmlFormatter.OuterEntries IsNot Nothing Then Me.Logger.Trace("Support for outerrable objects is enabled")
        ElseIf TypeOf Me.Formatter Is SoapFormatter Then
            Me.Logger.Debug("Using SOAP formatting method")
        Else
            Me.Logger.Debug("Using {0} formatting method", Me.Formatter.GetType())
        End If
    End Sub
#End Region
    Public Sub Dispose() Implements IDisposable.Dispose
        '' Close in memory stream for all external entries.
        Me.Logger.Debug("Begin disposing external entry streams...")
        For Each e As ZipEntry In Me.ExternalEntries
            e.Stream.Dispose()
        Next
        Me.ExternalEntries.Clear()
        GC.SuppressFinalize(Me)
        Me.Logger.Debug("Finished disposing ZipFormatter external entry streams.")
    End Sub
End Class
End Namespace
