' Plugs M-Bus support into an IP platform. The constructor adds the M-Bus toolbox, registers the
' compilation methods, declares IP2MBusDeviceResource as a supported resource type, and registers
' this assembly with the platform's surrogate resolver. GetDeviceTemplateExtension returns the
' device template embedded in the assembly as text.
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.MBus
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.IP2.MBus
Imports Braretix.Shared.Properties
Imports System.IO
Imports System.Reflection
Imports System.Text

Namespace Model.Platforms.IP2.MBus
    Public Class IP2MBusPlatformExtension
        Inherits IPPlatformExtension

        Public Sub New(platform As IPPlatform)
            MyBase.New(platform)

            Me.DefaultToolboxExtensions.Add(New IP2MBusToolbox())
            Dim extension = New IP2MBusCompilation()
            extension.RegisterMethods(Me)
            Me.SupportedResourceTypes.Add(GetType(IP2MBusDeviceResource))

            ' A Nothing platform is still passed to the base constructor. Only the surrogate
            ' registration is skipped.
            If platform IsNot Nothing Then platform.InheritedTypesSurrogateResolver.Register(Assembly.GetExecutingAssembly())
        End Sub

        ''' <summary>
        ''' Returns the embedded device template as text. It is decoded as UTF-8, and a leading
        ''' byte-order mark is dropped.
        ''' </summary>
        Public Overrides Function GetDeviceTemplateExtension() As String

            ' The template must be embedded under exactly this manifest name, or no stream is
            ' returned.
            Using stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.IP2MBusDeviceTemplate.xml")
                ' A VB array bound is the last index, so Length - 1 gives a buffer of exactly
                ' Length bytes for a single Read.
                Dim templateContent(CInt(stream.Length - 1)) As Byte
                stream.Read(templateContent, 0, templateContent.Length)
                Return Encoding.UTF8.GetString(templateContent).TrimStart(ChrW(&HFEFF))
            End Using

        End Function

    End Class
End Namespace
