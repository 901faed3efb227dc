' Base types for template files and for the manager that locates them. TemplateFile holds a path
' and leaves loading and saving to subclasses. TemplateFileManager resolves names between two
' libraries: a shipped "Templates" folder one level above the configuration files base directory,
' and a per-user "My Templates" folder under the application documents folder. A relative name
' begins with one of these subdirectory names. GetTemplateAbsolutePath roots it and adds the
' extension, and GetTemplateRelativePath turns a full path back into that form. TemplateInfo is
' the base for loaded template contents.
Imports System.IO

Namespace Configuration
    Public MustInherit Class TemplateFile
        Private m_Filename As String

        Public Sub New(ByVal templatePath As String)
            m_Filename = templatePath
        End Sub
        Public MustOverride Function Load() As TemplateInfo
        Public MustOverride Sub [Save](ByVal info As TemplateInfo)

        Public ReadOnly Property Filename As String
            Get
                Return m_Filename
            End Get
        End Property

        ''' <summary>
        ''' Drops the directory and the last extension, so C:\App\Templates\B.xml gives "B".
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileNameWithoutExtension(Filename)
            End Get
        End Property

        ''' <summary>
        ''' The base check is only that the file exists; overrides can add content checks.
        ''' </summary>
        Public Overridable Sub Validate()
            If Not IsTemplateExists() Then
                Throw New FileNotFoundException(String.Format("Template file '{0}' not found.", Filename))
            End If
        End Sub

        ''' <summary>
        ''' A null or empty filename returns False without touching the file system.
        ''' </summary>
        Public Function IsTemplateExists() As Boolean
            If Not String.IsNullOrEmpty(Filename) Then
                Return File.Exists(Filename)
            Else
                Return False
            End If

        End Function
    End Class

    Public MustInherit Class TemplateFileManager
        Protected Sub New()

        End Sub

        Protected ReadOnly Property TemplatesFilesBaseDirectory As String
            Get
                ' GetFullPath resolves the "..", so a base of C:\App\Config gives C:\App.
                Return Path.GetFullPath(Path.Combine(GeneralSettings.ConfigurationFilesBaseDirectory, ".."))
            End Get
        End Property

        Public Overridable ReadOnly Property TemplatesSubdirectory As String
            Get
                Return _TemplatesSubdirectory
            End Get
        End Property
        ''' <summary>
        ''' Default subdirectory names; the overridable properties let subclasses change them.
        ''' </summary>
        Private _TemplatesSubdirectory As String = "Templates"

        Public Overridable ReadOnly Property MyTemplatesSubdirectory As String
            Get
                Return _MyTemplatesSubdirectory
            End Get
        End Property
        Private _MyTemplatesSubdirectory As String = "My Templates"

        Protected ReadOnly Property TemplatesLibraryPath As String
            Get
                Return Path.Combine(TemplatesFilesBaseDirectory, TemplatesSubdirectory)
            End Get
        End Property

        ''' <summary>
        ''' Reading this property creates the folder if it is missing, so it has a side effect.
        ''' </summary>
        Public ReadOnly Property MyTemplatesLibraryPath As String
            Get
                Dim path As String = IO.Path.Combine(GeneralSettings.ApplicationDocumentsFolderPath, MyTemplatesSubdirectory)
                If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
                Return path
            End Get
        End Property

        Public Overridable ReadOnly Property TemplatesLibraryName As String
            Get
                Return String.Format("{0} Templates", TemplateName)
            End Get
        End Property

        Public Overridable ReadOnly Property MyTemplatesLibraryName As String
            Get
                Return String.Format("My {0} Templates", TemplateName)
            End Get
        End Property

        Public MustOverride ReadOnly Property TemplateName As String

        Public MustOverride ReadOnly Property TemplateExtension As String

        ''' <summary>
        ''' Example: Docs\My Templates\A.xml loses ".xml" and then the leading "Docs\", giving "My
        ''' Templates\A". C:\App\Templates\B.xml gives "Templates\B". Any other input is returned
        ''' unchanged. StartsWith is case-sensitive, and the user library is tested first.
        ''' </summary>
        Public Function GetTemplateRelativePath(ByVal templateName As String) As String
            Dim relativePath As String
            If templateName.StartsWith(MyTemplatesLibraryPath) Then
                Dim templateExtension As String = Path.GetExtension(templateName)
                ' The +1 also removes the separator after the documents folder path.
                relativePath = templateName.Remove(templateName.Length() - templateExtension.Length(), templateExtension.Length()).Remove(0, GeneralSettings.ApplicationDocumentsFolderPath.Length() + 1)
            ElseIf templateName.StartsWith(TemplatesLibraryPath) Then
                Dim templateExtension As String = Path.GetExtension(templateName)
                relativePath = templateName.Remove(templateName.Length() - templateExtension.Length(), templateExtension.Length()).Remove(0, TemplatesFilesBaseDirectory.Length() + 1)
            Else
                relativePath = templateName
            End If

            Return relativePath
        End Function

        Public Function GetTemplateAbsolutePath(ByVal templateName As String) As String
            Return GetTemplateAbsolutePath(templateName, True)
        End Function

        ''' <summary>
        ''' Example: "Templates\B" becomes C:\App\Templates\B. It is not a directory and has no
        ''' extension, so TemplateExtension is appended. Names that are not rooted and begin with
        ''' neither subdirectory throw ArgumentException.
        ''' </summary>
        Public Function GetTemplateAbsolutePath(ByVal templateName As String, ByVal appendTemplateExtension As Boolean) As String
            Dim absoluteTemplateName As String = PrependAbsoluteFolderName(templateName)
            Dim isTemplateDirectory As Boolean = Me.IsTemplateDirectory(templateName)
            Dim endsWithTempalteExtension As Boolean = Path.GetExtension(absoluteTemplateName) IsNot String.Empty

            ' The extension is added only for a non-directory, when appending is requested and no
            ' extension is present yet.
            Return absoluteTemplateName + If(Not isTemplateDirectory AndAlso appendTemplateExtension AndAlso Not endsWithTempalteExtension, Me.TemplateExtension, String.Empty)
        End Function

        ''' <summary>
        ''' A single invalid character rejects the name. Path separators count as invalid file-name
        ''' characters, so names with subfolders fail here.
        ''' </summary>
        Public Overridable Sub ValidateTemplateName(ByVal templateName As String)
            If String.IsNullOrEmpty(templateName) Then
                Throw New ArgumentException("Template name must not be empty.")
            ElseIf templateName.Intersect(Path.GetInvalidFileNameChars()).Any() Then
                Throw New ArgumentException(String.Format("Template name '{0}' contains invalid characters.", templateName))
            End If
        End Sub

        ''' <summary>
        ''' Rooted paths pass through unchanged; relative names are placed under the folder that
        ''' owns their leading subdirectory.
        ''' </summary>
        Private Function PrependAbsoluteFolderName(ByVal templateName As String) As String
            If Path.IsPathRooted(templateName) Then
                Return templateName
            ElseIf templateName.StartsWith(MyTemplatesSubdirectory) Then
                Return Path.Combine(GeneralSettings.ApplicationDocumentsFolderPath, templateName)
            ElseIf templateName.StartsWith(TemplatesSubdirectory) Then
                Return Path.Combine(TemplatesFilesBaseDirectory, templateName)
            Else
                Throw New ArgumentException("Invalid template name!")
            End If
        End Function

        ''' <summary>
        ''' Maps both the relative and the absolute form of a name to its library subdirectory name;
        ''' any other name is returned as it is.
        ''' </summary>
        Private Function GetTemplateBasePath(ByVal templateName As String) As String
            If templateName.StartsWith(MyTemplatesSubdirectory) OrElse _
                templateName.StartsWith(PrependAbsoluteFolderName(MyTemplatesSubdirectory)) Then
                Return MyTemplatesSubdirectory
            ElseIf templateName.StartsWith(TemplatesSubdirectory) OrElse _
                templateName.StartsWith(PrependAbsoluteFolderName(TemplatesSubdirectory)) Then
                Return TemplatesSubdirectory
            Else
                Return templateName
            End If
        End Function

        ''' <summary>
        ''' A path that does not exist counts as not a directory; an invalid relative name throws in
        ''' PrependAbsoluteFolderName.
        ''' </summary>
        Private Function IsTemplateDirectory(ByVal templateName As String) As Boolean
            Dim absoluteTemplatePath As String = PrependAbsoluteFolderName(templateName)

            Dim isDirectory As Boolean = False
            If Directory.Exists(absoluteTemplatePath) AndAlso _
                (File.GetAttributes(absoluteTemplatePath) And FileAttributes.Directory) <> 0 Then

                isDirectory = True
            End If

            Return isDirectory
        End Function

        Public MustOverride Function ListTemplates() As List(Of TemplateFile)

        Public MustOverride Function ListMyTemplates() As List(Of TemplateFile)

        Public MustOverride Function CreateTemplate(ByVal templateName As String) As TemplateFile

    End Class


    ''' <summary>
    ''' Base for template contents; the default Validate accepts everything.
    ''' </summary>
    Public Class TemplateInfo
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overridable Sub Validate()
        End Sub
    End Class

End Namespace
