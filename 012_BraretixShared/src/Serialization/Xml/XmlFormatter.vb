' Exposes the XML serializer through the standard IFormatter interface. Serialize creates an
' ObjectWriter for the graph, copies the binder, context, surrogate selector and outer-entry list
' to it, and writes to the stream. Deserialize passes the same settings to an ObjectReader.
Imports System.IO
Imports System.Runtime.Serialization

Imports Braretix.Shared.Tools

Namespace Serialization.Xml
    Public Class XmlFormatter
        Implements IFormatter

        Private m_Binder As SerializationBinder
        Private m_Context As StreamingContext
        Private m_SurrogateSelector As ISurrogateSelector

        ''' <summary>
        ''' Nothing when outer entries are disabled. Otherwise the same list instance is handed to
        ''' every writer and reader, so entries added while serializing can be read here after
        ''' Serialize returns, and later calls keep adding to it.
        ''' </summary>
        Private m_OuterEntries As List(Of ZipEntry)

        Public Property Binder As SerializationBinder Implements IFormatter.Binder
            Get
                Return m_Binder
            End Get
            Set(value As SerializationBinder)
                m_Binder = value
            End Set
        End Property

        Public Property Context As StreamingContext Implements IFormatter.Context
            Get
                Return m_Context
            End Get
            Set(value As StreamingContext)
                m_Context = value
            End Set
        End Property

        Public Property SurrogateSelector As ISurrogateSelector Implements IFormatter.SurrogateSelector
            Get
                Return m_SurrogateSelector
            End Get
            Set(value As ISurrogateSelector)
                m_SurrogateSelector = value
            End Set
        End Property

        Public ReadOnly Property OuterEntries As List(Of ZipEntry)
            Get
                Return m_OuterEntries
            End Get
        End Property

        ''' <summary>
        ''' Passing False leaves the list Nothing, which makes the writer's SupportOuterEntries
        ''' False and keeps all data inline.
        ''' </summary>
        Public Sub New(enableOuterEntries As Boolean)
            If enableOuterEntries Then
                m_OuterEntries = New List(Of ZipEntry)
            End If

        End Sub
        ''' <summary>
        ''' Outer entries are enabled by default.
        ''' </summary>
        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(enableOuterEntries As Boolean, binder As SerializationBinder)
            Me.New(enableOuterEntries)
            m_Binder = binder
        End Sub

        Public Function Deserialize(serializationStream As IO.Stream) As Object Implements IFormatter.Deserialize
            Dim reader As New Serialization.Xml.ObjectReader()

            reader.Binder = Me.Binder
            reader.Context = Me.Context
            reader.SurrogateSelector = Me.SurrogateSelector
            ' The reader gets the same list the writer fills, so outer data has to be present in
            ' it before reading.
            reader.OuterEntries = OuterEntries

            Return reader.Read(serializationStream)
        End Function

        Public Sub Serialize(serializationStream As IO.Stream, graph As Object) Implements IFormatter.Serialize
            Dim writer As New Serialization.Xml.ObjectWriter(graph)
            writer.Binder = Me.Binder
            writer.Context = Me.Context
            writer.SurrogateSelector = Me.SurrogateSelector
            ' The writer adds the outer entries it produces to this shared list, and
            ' MakeUniqueOuterEntryName checks new names against the entries already in it.
            writer.OuterEntries = OuterEntries

            writer.Write(serializationStream)
        End Sub
    End Class
End Namespace
