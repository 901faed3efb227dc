' Adds M-Bus support to an IP platform. The constructor registers the M-Bus toolbox, lets an
' MBusCompilation attach its methods to this extension and adds MBusDeviceResource to the
' supported resource types. GetDeviceTemplateExtension reads the embedded device template resource
' again on every call and returns it as text.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Braretix.Gpl.Model.Compilation.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Model.Platforms.IP.MBus
    Public Class MbusPlatformExtension
        Inherits IPPlatformExtension

        Public Sub New(ByVal platform As IPPlatform)
            MyBase.New(platform)

            DefaultToolboxExtensions.Add(New MBusToolbox)
            ' The MBusCompilation object is not kept; only what RegisterMethods attaches to this
            ' extension remains.
            With New MBusCompilation
                .RegisterMethods(Me)
            End With
            SupportedResourceTypes.Add(GetType(MBusDeviceResource))

        End Sub

        Public Overrides Function GetDeviceTemplateExtension() As String
            Dim template As String
            Using stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.MBusDeviceTemplate.xml")
                Dim data = New Byte(stream.Length - 1) {}

                stream.Read(data, 0, data.Length)

                ' The template is decoded as UTF-8, and a leading byte-order mark is dropped.
                template = Encoding.UTF8.GetString(data).TrimStart(ChrW(&HFEFF))
            End Using

            Return template

        End Function
    End Class
End Namespace
