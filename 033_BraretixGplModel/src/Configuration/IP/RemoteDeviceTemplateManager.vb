' Lists and creates remote BACnet device template files. Library and user template folders are the
' base locations with a "Remote BACnet Device" subfolder added. Template files carry the .rdtx
' extension and are found recursively. Each path is wrapped in a RemoteDeviceTemplateFile, which
' does the actual reading and writing.
Imports System.IO

Namespace Configuration.IP
    Public Class RemoteDeviceTemplateManager
        Inherits TemplateFileManager

        ''' <summary>
        ''' The same string is the display name and the subfolder name used by both directory
        ''' properties below.
        ''' </summary>
        Public Overrides ReadOnly Property TemplateName As String
            Get
                Return "Remote BACnet Device"
            End Get
        End Property

        Public Overrides ReadOnly Property TemplatesSubdirectory As String
            Get
                Return System.IO.Path.Combine(MyBase.TemplatesSubdirectory, TemplateName)
            End Get
        End Property

        Public Overrides ReadOnly Property MyTemplatesSubdirectory As String
            Get
                Return System.IO.Path.Combine(MyBase.MyTemplatesSubdirectory, TemplateName)
            End Get
        End Property

        Public Overrides ReadOnly Property TemplateExtension As String
            Get
                Return ".rdtx"
            End Get
        End Property

        Public Overrides Function ListTemplates() As System.Collections.Generic.List(Of TemplateFile)
            Dim result As List(Of TemplateFile) = New List(Of TemplateFile)

            If Directory.Exists(TemplatesLibraryPath) Then
                ' The pattern becomes "*.rdtx", and AllDirectories also picks up templates in
                ' nested subfolders. When the library folder does not exist, the result is an
                ' empty list.
                For Each filename As String In Directory.EnumerateFiles(TemplatesLibraryPath, String.Concat("*", TemplateExtension), SearchOption.AllDirectories)
                    result.Add(New RemoteDeviceTemplateFile(filename))
                Next
            End If

            Return result
        End Function

        Public Overrides Function ListMyTemplates() As System.Collections.Generic.List(Of TemplateFile)
            Dim result As List(Of TemplateFile) = New List(Of TemplateFile)

            ' Here the folder is enumerated directly, so a missing user folder surfaces as a
            ' DirectoryNotFoundException from EnumerateFiles and not as an empty list.
            For Each filename As String In Directory.EnumerateFiles(MyTemplatesLibraryPath, String.Concat("*", TemplateExtension), SearchOption.AllDirectories)
                result.Add(New RemoteDeviceTemplateFile(filename))
            Next

            Return result
        End Function

        Public Overrides Function CreateTemplate(ByVal templateName As String) As TemplateFile
            ' Only builds the file wrapper for the resolved path; nothing is written to disk until
            ' Save is called on it.
            Return New RemoteDeviceTemplateFile(GetTemplateAbsolutePath(templateName))
        End Function
    End Class

End Namespace
