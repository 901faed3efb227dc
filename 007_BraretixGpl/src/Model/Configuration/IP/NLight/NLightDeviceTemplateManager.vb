' Finds and creates nLight device template files by overriding the base template manager's name,
' folder and extension settings. Both subdirectory properties put "nLight\Devices" under the base
' paths. Both list methods scan their library path recursively for .ndtx files and wrap each match
' in an NLightDeviceTemplateFile. CreateTemplate wraps a path that the inherited
' GetTemplateAbsolutePath builds from a name.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Model.Configuration.IP.NLight

   Public Class NLightDeviceTemplateManager
      Inherits TemplateFileManager

      Public Sub New()
         MyBase.New()
      End Sub

      Public Overrides ReadOnly Property TemplateName As String
         Get
            ' This value is also the folder segment in both subdirectory properties, so changing
            ' it changes where templates are looked up.
            Return "nLight"
         End Get
      End Property

      Public Overrides ReadOnly Property TemplatesSubdirectory As String
         Get
            ' Example: a base subdirectory T gives T\nLight\Devices. MyTemplatesSubdirectory below
            ' follows the same layout.
            Return Path.Combine(MyBase.TemplatesSubdirectory, Path.Combine(TemplateName, "Devices"))
         End Get
      End Property

      Public Overrides ReadOnly Property MyTemplatesSubdirectory As String
         Get
            Return Path.Combine(MyBase.MyTemplatesSubdirectory, Path.Combine(TemplateName, "Devices"))
         End Get
      End Property

      Public Overrides ReadOnly Property TemplateExtension As String
         Get
            ' Both list methods build their search pattern "*.ndtx" from this, so they skip files
            ' with any other extension.
            Return ".ndtx"
         End Get
      End Property

      Public Overrides Function ListTemplates() As List(Of TemplateFile)
         Dim templates As New List(Of TemplateFile)

         ' Subfolders are searched too, matching on .ndtx. Files are only wrapped here, so a bad
         ' file fails later at Load. A missing folder throws DirectoryNotFoundException.
         For Each templatePath As String In Directory.EnumerateFiles(Me.TemplatesLibraryPath, "*" + Me.TemplateExtension, SearchOption.AllDirectories)
            templates.Add(New NLightDeviceTemplateFile(templatePath))
         Next templatePath

         Return templates
      End Function

      Public Overrides Function ListMyTemplates() As List(Of TemplateFile)
         Dim templates As New List(Of TemplateFile)

         ' This is the same recursive scan as ListTemplates, run over MyTemplatesLibraryPath, and
         ' a missing folder also throws here.
         For Each templatePath As String In Directory.EnumerateFiles(Me.MyTemplatesLibraryPath, "*" + Me.TemplateExtension, SearchOption.AllDirectories)
            templates.Add(New NLightDeviceTemplateFile(templatePath))
         Next templatePath

         Return templates
      End Function

      Public Overrides Function CreateTemplate(templateName As String) As TemplateFile
         ' The name becomes a path through the inherited GetTemplateAbsolutePath, which is then
         ' wrapped the same way as listed files.
         Return New NLightDeviceTemplateFile(Me.GetTemplateAbsolutePath(templateName))
      End Function
   End Class
End Namespace
