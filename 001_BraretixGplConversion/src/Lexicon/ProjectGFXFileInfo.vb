' Wraps a gfx project file and moves its content between three forms: a zipped byte stream, its
' unpacked entries, and a parsed Project. In the unpacked form, XML parts are held as UTF-8 text
' and other parts as copied streams. Load opens the file and goes straight to the parsed form.
' OpenOnTextMode and OpenOnProjectMode convert in either direction, always passing through the
' stream form that SaveProjectToStream and SaveTextsToStream produce, and they release the fields
' of the form they leave. Mode records which form is live, Save writes the parsed form to
' OutputFileName, and Resources and Shapes are read lazily from the parsed project.
Imports System.IO
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Lon.AX
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Services.Virtuals
Imports Braretix.Shared.Tools

Namespace Lexicon

    Public Class ProjectGFXFileInfo
        Inherits FileInfo

        ''' <summary>
        ''' Says which representation holds the data: Stream means Stream has the zip bytes, Text
        ''' means Xmls and ZipEntries hold the unpacked parts, and Project means m_Project holds the
        ''' parsed project.
        ''' </summary>
        Private Enum ProjectMode
            None
            Stream
            Text
            Project
        End Enum
        ''' <summary>
        ''' Set only after Load's parse succeeds, so a Load that threw can be called again.
        ''' </summary>
        Private m_Loaded As Boolean
        Private m_Resources As List(Of ResourceUsageInfo)


        Private m_Shapes As List(Of Shape)


        Private m_Project As Project

        Public ReadOnly Property Resources As List(Of ResourceUsageInfo)
            Get
                ' Built from Project on first read, so when the cache is empty a parsed Project
                ' must be present; otherwise reading Project.ResourceManager throws on the null
                ' reference.
                If m_Resources Is Nothing Then m_Resources = GetResources()
                Return m_Resources
            End Get
        End Property

        Public ReadOnly Property Shapes As List(Of Shape)
            Get
                ' Same lazy rule as Resources: the list is built from the current Project, which
                ' must not be Nothing.
                If m_Shapes Is Nothing Then m_Shapes = GetShapes()
                Return m_Shapes
            End Get
        End Property


        ''' <summary>
        ''' Unpacked XML parts as text, filled by OpenOnTextMode and packed back by
        ''' SaveTextsToStream, so edits to their Value reach the project on the next switch to
        ''' Project mode.
        ''' </summary>
        Public Property Xmls As New List(Of FileInfo)()
        ''' <summary>
        ''' Non-XML parts kept as copied streams; they are packed back after the XML parts.
        ''' </summary>
        Public ReadOnly Property ZipEntries As New List(Of IZipEntry)()
        Public ReadOnly Property Loaded As Boolean
            Get
                Return m_Loaded
            End Get
        End Property

        Public Property Project As Project
            Get
                Return m_Project
            End Get
            Set(value As Project)
                ' Dropping the project also drops the caches built from it. Every switch away from
                ' Project mode assigns Nothing here, so the next parsed project starts with fresh
                ' lists.
                If value Is Nothing Then
                    m_Resources = Nothing
                    m_Shapes = Nothing
                End If
                m_Project = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as Stream, though Stream itself stays empty until Load opens the file.
        ''' </summary>
        Private Property Mode As ProjectMode = ProjectMode.Stream
        Public Property Stream As Stream

        Public Sub New(filename As FileInfo)
            ' Only the source's Name goes to the base; OutputFileName is copied, with a null or
            ' empty value stored as an empty string.
            MyBase.New(filename.Name)
            Me.OutputFileName = If(Not String.IsNullOrEmpty(filename.OutputFileName), filename.OutputFileName, "")
            Me.DisableGlobalProcessingInCaseError = False
        End Sub
        Public Overrides Sub Load()

            If Not m_Loaded Then
                Me.Mode = ProjectMode.Stream
                ' This file stream becomes Me.Stream and is disposed in OpenOnProjectMode's
                ' Finally, whether or not the parse succeeds.
                Me.Stream = New FileStream(Me.Name, FileMode.Open, FileAccess.Read)
                OpenOnProjectMode()
                m_Loaded = True
            End If
        End Sub
        Public Sub OpenOnProjectMode()
            If Me.Mode = ProjectMode.Project Then Return
            ' Text mode is first packed back into a zip stream, because Project.FromStream reads
            ' only the stream form.
            If Me.Mode = ProjectMode.Text Then SaveTextsToStream()
            Try
                Me.Project = Project.FromStream(Me.Stream)
                Me.SetPlatform()
            Catch ex As Exception
                ' Marks the file as failed before the wrapped error propagates.
                Me.CannotProcessing = True
                Throw New Exception(String.Format("The project may not be a valid gfx project file: {0}", ex.GetBaseException().Message), ex.InnerException)
            Finally
                ' Runs on success and failure alike: the unpacked parts and the stream are
                ' released. After a failed parse none of the three forms is held, and Mode keeps
                ' its old value because the line after the Try is not reached.
                ZipEntries.Clear()
                Xmls.Clear()
                Me.Stream?.Dispose()
                Me.Stream = Nothing
            End Try
            Me.Mode = ProjectMode.Project
        End Sub


        Private Sub SetPlatform()
            ' If the project has no DeviceModelType custom property, the template lookups below
            ' run with the empty model type.
            Dim modelType As String = String.Empty
            Dim devicePlatform As Platform = Nothing
            If Me.Project.Properties.CustomProperties.Item("DeviceModelType") IsNot Nothing Then
                modelType = CStr(Me.Project.Properties.CustomProperties.Item("DeviceModelType").Value)
            End If

            ' Template managers are asked in the order IP, BACnet, ShortStack, and the first that
            ' has a template for the model type decides the device and platform. If none has one,
            ' the project's platform is left as loaded.
            If IPDeviceTemplateManager.Instance.GetTemplateForModelType(modelType) IsNot Nothing Then
                Dim device As New DynamicDevice()
                Dim deviceInfo As New VirtualDeviceInformationService(device, "Virtual", "0", "Virtual", modelType, Nothing)
                device.AddService(deviceInfo)
                devicePlatform = New Braretix.Gpl.Model.Platforms.IP.IPPlatform(device, Nothing)
            ElseIf BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelType) IsNot Nothing Then
                Dim device As New BacnetDevice
                device.SetModelType(modelType)
                ' No BCP server holds this device: a closed connection of its own (as the IP branch's device has) is the one its platform tracks.
                device.AddService(New DynamicDevice())
                devicePlatform = New Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform(device, Nothing)
            ElseIf ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(modelType) IsNot Nothing Then
                Dim device As New AXDevice(Nothing)
                ' For ShortStack the model type string is used to build the device's program ID.
                device.SetProgramId(New Lon.ProgramIdInfo(modelType))
                devicePlatform = New Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform(device, Nothing)
            End If

            If devicePlatform IsNot Nothing Then
                Me.Project.SetDevicePlatform(devicePlatform)
            End If

        End Sub
        Private Sub SaveTextsToStream()
            If Me.Mode = ProjectMode.Text Then
                ' Temporary streams for the encoded XML parts, disposed in Finally once
                ' compression has finished or failed.
                Dim streams As New List(Of Stream)()
                Dim entries As New List(Of IZipEntry)()
                Me.Stream = New MemoryStream()
                Try

                    For Each xml As FileInfo In Me.Xmls
                        ' Each XML text is re-encoded as UTF-8, the same encoding OpenOnTextMode
                        ' used to decode it.
                        Dim xmlStream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml.Value))
                        streams.Add(xmlStream)
                        entries.Add(New ZipEntry(xml.Name, xmlStream))
                    Next
                    ' The non-XML parts follow the XML parts in the new archive.
                    entries.AddRange(Me.ZipEntries)
                    ZipCompressionTools.CompressStreams(entries, Me.Stream)
                    ' Mode becomes Stream only after compression succeeds; on failure the file is
                    ' flagged and the original exception is rethrown unchanged.
                    Me.Mode = ProjectMode.Stream

                Catch ex As Exception
                    Me.CannotProcessing = True

                    Throw
                Finally
                    entries.Clear()


                    For Each s As Stream In streams
                        s.Dispose()
                    Next
                End Try
            End If
        End Sub
        Private Sub OpenOnStreamMode()
            ' Brings either of the other forms back to the zip stream without parsing it.
            If Me.Mode = ProjectMode.Stream Then Return
            If Me.Mode = ProjectMode.Project Then SaveProjectToStream()
            If Me.Mode = ProjectMode.Text Then SaveTextsToStream()
        End Sub
        Public Sub OpenOnTextMode()
            If Me.Mode = ProjectMode.Text Then Return
            ' From Project mode, the project is first serialized into a fresh MemoryStream, which
            ' is then unpacked.
            If Me.Mode = ProjectMode.Project Then SaveProjectToStream()
            Dim entries As List(Of IZipEntry) = Nothing
            Dim xmlentry As ZipEntry = Nothing
            Try
                entries = ZipCompressionTools.DecompressStreams(Me.Stream)
                For Each entry As ZipEntry In entries
                    xmlentry = entry
                    ' The extension is lower-cased before the test, so a part named Page.XML is
                    ' treated as XML.
                    Dim ext As String = FileInfo.GetExtension(entry.Name).ToLower()
                    If ext = "xml" Then
                        Xmls.Add(New FileInfo(entry.Name, System.Text.Encoding.UTF8.GetString(FileInfo.ReadStream(entry.Stream))))
                    Else
                        ' Non-XML streams are copied because every decompressed entry stream is
                        ' disposed in Finally.
                        ZipEntries.Add(New ZipEntry(entry.Name, FileInfo.CopyStream(entry.Stream)))
                    End If
                Next
                ' The project and stream are released, and Mode set to Text, only after every
                ' entry has been unpacked; an error midway leaves them in place.
                Me.Project?.Dispose()
                Me.Project = Nothing
                Me.Stream?.Dispose()
                Me.Stream = Nothing
                Me.Mode = ProjectMode.Text

            Catch ex As Exception
                Me.CannotProcessing = True
                Throw New Exception(String.Format("Gfx project file error: {0}", ex.Message), ex.InnerException)
            Finally
                If entries IsNot Nothing Then
                    For Each entry In entries
                        entry.Stream?.Dispose()
                    Next
                End If
            End Try
        End Sub


        Public Overrides Sub Save()
            ' Saving needs the parsed form, so Text or Stream state is converted first.
            If Me.Mode <> ProjectMode.Project Then OpenOnProjectMode()
            Me.Project.SaveToFile(Me.OutputFileName)
        End Sub
        Public Sub SaveProjectToStream()
            If Me.Mode = ProjectMode.Project Then
                ' Replaces Stream with the serialized project. The project is disposed and dropped
                ' even if saving throws, while Mode moves to Stream only on success.
                Me.Stream = New MemoryStream()
                Try
                    Me.Project.SaveToStream(Me.Stream, True)
                    Me.Mode = ProjectMode.Stream
                Finally
                    Me.Project?.Dispose()
                    Me.Project = Nothing
                End Try
            End If
        End Sub


        Private Function GetShapes() As List(Of Shape)
            Dim shapeList As New List(Of Shape)()
            ' Only documents that are drawing documents contribute, so the result holds their
            ' shapes in document order.
            For Each document As IDocument In Me.Project.Documents
                Dim drawingDocument As IDrawingDocument = TryCast(document, IDrawingDocument)
                If drawingDocument IsNot Nothing Then
                    shapeList.AddRange(drawingDocument.Shapes)
                End If
            Next
            Return shapeList
        End Function

        Private Function GetResources() As List(Of ResourceUsageInfo)
            ' Copies UsedResources into a new list so the cache is a separate list from the
            ' manager's collection.
            Return New List(Of ResourceUsageInfo)(Me.Project.ResourceManager.UsedResources)
        End Function

    End Class


End Namespace
