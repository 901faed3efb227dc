Imports System.IO
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools

''' <summary>
''' Reads and writes projects. A project file (.gfx, format XmlZip) is a zip holding:
''' <list type="bullet">
''' <item>Project.xml: the project written by the XML formatter;</item>
''' <item>the outer entries the formatter writes apart (Config\..., Info\FavoritesGroupsSecurity.xml...);</item>
''' <item>the files the device platform adds (Info\Favorites.xml, Info\ProjectInfo.xml, Info\LcdScreen.xml...);</item>
''' <item>when asked, the toolbox assemblies the project uses, under References\.</item>
''' </list>
''' The Xml format is Project.xml alone, without outer entries.
''' </summary>
Public NotInheritable Class ProjectStreamManager

    Public Const ProjectEntryName As String = "Project.xml"
    Public Const ReferencesFolder As String = "References\"

    Private Shared ReadOnly _Instance As New ProjectStreamManager()

    Public Shared ReadOnly Property Instance As ProjectStreamManager
        Get
            Return _Instance
        End Get
    End Property

    Private Sub New()
    End Sub

#Region "Opening"

    Public Function OpenProject(stream As Stream) As Project
        Return OpenProject(stream, SerializationFormat.XmlZip)
    End Function

    Public Function OpenProject(stream As Stream, format As SerializationFormat) As Project
        Dim missingReferences As New List(Of MissingReferenceInfo)
        Dim project As Project
        Select Case format
            Case SerializationFormat.XmlZip
                project = DirectCast(ReadXmlZip(stream, ProjectEntryName, missingReferences), Project)
            Case SerializationFormat.Xml
                project = DirectCast(ReadXml(stream, Nothing, missingReferences), Project)
            Case Else
                Throw New NotSupportedException(String.Format("The project format {0} is not supported.", format))
        End Select
        project.MissingReferenceList.AddRange(missingReferences)
        Return project
    End Function

    ''' <summary>
    ''' Reads the object graph held in the entry <paramref name="mainEntryName"/> of a zip, the
    ''' other entries being the outer entries the graph refers to.
    ''' </summary>
    Friend Shared Function ReadXmlZip(stream As Stream, mainEntryName As String, missingReferences As List(Of MissingReferenceInfo)) As Object
        Dim outerEntries As New List(Of ZipEntry)
        Dim mainEntry As ZipEntry = Nothing
        Dim zipEntries As List(Of IZipEntry) = ZipCompressionTools.DecompressStreams(stream)
        Try
            ' The entry streams read through the zip: each one is copied so that the reader can
            ' seek in it.
            For Each entry As IZipEntry In zipEntries
                Dim copy As New ZipEntry(entry.Name, New MemoryStream(ZipCompressionTools.ReadStreamContent(entry.Stream)))
                If String.Equals(entry.Name, mainEntryName, StringComparison.OrdinalIgnoreCase) Then
                    mainEntry = copy
                Else
                    outerEntries.Add(copy)
                End If
            Next
        Finally
            zipEntries.ForEach(Sub(z) z.Stream.Dispose())
        End Try

        Try
            If mainEntry Is Nothing Then
                Throw New SerializationException(String.Format("The file holds no {0} entry.", mainEntryName))
            End If
            Return ReadXml(mainEntry.Stream, outerEntries, missingReferences)
        Finally
            If mainEntry IsNot Nothing Then mainEntry.Stream.Dispose()
            outerEntries.ForEach(Sub(z) z.Stream.Dispose())
        End Try
    End Function

    Friend Shared Function ReadXml(stream As Stream, outerEntries As List(Of ZipEntry), missingReferences As List(Of MissingReferenceInfo)) As Object
        Dim deserializationContext As New DeserializationStreamingContext()
        Using binder As New ProjectSerializationBinder()
            Dim formatter As New XmlFormatter(outerEntries IsNot Nothing, binder)
            If outerEntries IsNot Nothing Then formatter.OuterEntries.AddRange(outerEntries)
            formatter.SurrogateSelector = New ProjectSerializationSurrogateSelector()
            formatter.Context = New StreamingContext(StreamingContextStates.File, deserializationContext)

            Dim graph As Object = Nothing
            Try
                graph = formatter.Deserialize(stream)
            Finally
                ' Objects waiting for the whole graph (ports, resources) complete now; a code
                ' snippet's complete at insert, once its relations are set up.
                If TypeOf graph IsNot CodeLibrary.CodeSnippetPlaceHolder Then deserializationContext.NotifyDeserializationProcessCompleted()
            End Try

            missingReferences.AddRange(binder.MissingReferenceList)
            Return graph
        End Using
    End Function

#End Region

#Region "Saving"

    Public Sub SaveProject(stream As Stream, project As Project, format As SerializationFormat, includeExternalAssemblies As Boolean)
        Select Case format
            Case SerializationFormat.XmlZip
                Dim entries As New List(Of ZipEntry)
                If project.DevicePlatform IsNot Nothing Then
                    entries.AddRange(project.DevicePlatform.SaveExternalProjectFiles(project))
                End If

                If includeExternalAssemblies Then
                    For Each externalAssembly As Reflection.Assembly In project.ExternalAssemblies
                        If Not String.IsNullOrEmpty(externalAssembly.Location) AndAlso File.Exists(externalAssembly.Location) Then
                            entries.Add(New ZipEntry(ReferencesFolder & Path.GetFileName(externalAssembly.Location), New MemoryStream(File.ReadAllBytes(externalAssembly.Location))))
                        End If
                    Next
                End If

                WriteXmlZip(stream, project, ProjectEntryName, entries)

            Case SerializationFormat.Xml
                Dim formatter As New XmlFormatter(False)
                formatter.Context = New StreamingContext(StreamingContextStates.File)
                formatter.Serialize(stream, project)

            Case Else
                Throw New NotSupportedException(String.Format("The project format {0} is not supported.", format))
        End Select
    End Sub

    ''' <summary>
    ''' Writes a zip holding the graph in the entry <paramref name="mainEntryName"/>, the outer
    ''' entries the formatter wrote apart, then <paramref name="otherEntries"/>. Every entry stream
    ''' is disposed.
    ''' </summary>
    Friend Shared Sub WriteXmlZip(stream As Stream, graph As Object, mainEntryName As String, otherEntries As List(Of ZipEntry))
        Dim entries As New List(Of IZipEntry)
        Try
            Dim mainStream As New MemoryStream()
            entries.Add(New ZipEntry(mainEntryName, mainStream))
            Dim formatter As New XmlFormatter(True)
            formatter.Context = New StreamingContext(StreamingContextStates.File)
            formatter.Serialize(mainStream, graph)
            entries.AddRange(formatter.OuterEntries)
            entries.AddRange(otherEntries)
            ZipCompressionTools.CompressStreams(entries, stream)
        Finally
            entries.ForEach(Sub(z) z.Stream.Dispose())
            otherEntries.ForEach(Sub(z) z.Stream.Dispose())
        End Try
    End Sub

#End Region

End Class
