' Plugs EnOcean support into an IP platform. The constructor adds a toolbox, lets
' IP2EnOceanCompilation register its methods on this extension, adds IP2EnOceanDeviceResource to
' the supported resource types and registers this assembly's types with the platform's resolver.
' GetDeviceTemplateExtension returns the device template XML embedded in the same assembly.
Imports System.Reflection
Imports Braretix.Gpl.Model.Compilation.IP2.EnOcean
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Shared.Properties

Namespace Model.Platforms.IP2.EnOcean
    Public Class IP2EnOceanPlatformExtension
        Inherits IPPlatformExtension

        Public Sub New(platform As IPPlatform)
            MyBase.New(platform)
            MyBase.DefaultToolboxExtensions.Add(New IP2EnOceanToolbox())

            Dim enOceanCompilation = New IP2EnOceanCompilation()
            enOceanCompilation.RegisterMethods(Me)

            MyBase.SupportedResourceTypes.Add(GetType(IP2EnOceanDeviceResource))

            'Register types for resolver.
            If platform IsNot Nothing Then
                ' This runs only when a platform was given; the toolbox, compilation methods and
                ' resource type above are registered either way.
                platform.InheritedTypesSurrogateResolver.Register(Assembly.GetExecutingAssembly())
            End If
        End Sub

        Public Overrides Function GetDeviceTemplateExtension() As String
            Dim deviceTemplateData As String
            ' The name must match the embedded resource's manifest name, so renaming the file or
            ' the root namespace means changing this string. The bytes are decoded as UTF-8, and a
            ' leading byte-order mark is dropped.
            Using resourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.IP2EnOceanDeviceTemplate.xml")
                ' VB array bounds are upper bounds, so Length - 1 sizes the buffer to exactly
                ' Length bytes, and an empty resource gives an empty array.
                Dim data(resourceStream.Length - 1) As Byte
                resourceStream.Read(data, 0, data.Length)
                deviceTemplateData = Text.Encoding.UTF8.GetString(data).TrimStart(ChrW(&HFEFF))
            End Using
            Return deviceTemplateData
        End Function
    End Class

    ''' <summary>
    ''' Offers a single "Inputs &amp; Outputs" group holding one "EnOcean Device" element whose type
    ''' is IP2EnOceanDevice.
    ''' </summary>
    Public Class IP2EnOceanToolbox
        Inherits Toolbox

        Public Sub New()
            Dim io = New ToolboxGroup() With {.Name = "Inputs & Outputs"}
            MyBase.Groups.Add(io)

            io.Elements.Add(New ToolboxElement() With {.Name = "EnOcean Device", .Type = GetType(IP2EnOceanDevice)})
        End Sub
    End Class
End Namespace
