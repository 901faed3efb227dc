' Finds M-Bus device templates, files ending in .mdtx, under an "M-Bus" folder inside both the
' base template directories and the user's own. Each file found becomes an MBusDeviceTemplateFile.
' CreateTemplate wraps the path that GetTemplateAbsolutePath builds for a name.
Imports System.IO

Namespace Model.Configuration.IP.MBus
    Public Class MBusDeviceTemplateManager
        Inherits TemplateFileManager

        Public Overrides ReadOnly Property TemplateName As String
            Get
                Return "M-Bus"
            End Get
        End Property

        Public Overrides ReadOnly Property TemplatesSubdirectory As String
            Get
                ' Example: a base directory "Templates" becomes "Templates\M-Bus" on Windows.
                Return Path.Combine(MyBase.TemplatesSubdirectory, TemplateName)
            End Get
        End Property

        Public Overrides ReadOnly Property MyTemplatesSubdirectory As String
            Get
                Return Path.Combine(MyBase.MyTemplatesSubdirectory, TemplateName)
            End Get
        End Property

        Public Overrides ReadOnly Property TemplateExtension As String
            Get
                Return ".mdtx"
            End Get
        End Property

        Public Overrides Function ListTemplates() As List(Of TemplateFile)
            Dim files As New List(Of TemplateFile)

            ' A missing library folder yields an empty list.
            If Directory.Exists(TemplatesLibraryPath) Then
                ' The "*.mdtx" pattern is searched recursively, so files in nested folders are
                ' listed too.
                For Each templatePath In Directory.EnumerateFiles(TemplatesLibraryPath, "*" + TemplateExtension, SearchOption.AllDirectories)

                    files.Add(New MBusDeviceTemplateFile(templatePath))

                Next
            End If

            Return files
        End Function

        Public Overrides Function ListMyTemplates() As List(Of TemplateFile)
            Dim files As New List(Of TemplateFile)

            ' This folder is not checked for existence first, so Directory.EnumerateFiles raises
            ' DirectoryNotFoundException when it is missing.
            For Each templatePath In Directory.EnumerateFiles(MyTemplatesLibraryPath, "*" + TemplateExtension, SearchOption.AllDirectories)

                files.Add(New MBusDeviceTemplateFile(templatePath))

            Next

            Return files
        End Function

        Public Overrides Function CreateTemplate(templateName As String) As TemplateFile
            Return New MBusDeviceTemplateFile(GetTemplateAbsolutePath(templateName))
        End Function
    End Class
End Namespace
