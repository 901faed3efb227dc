' Adds EnOcean support to an IP platform. The constructor registers the EnOcean toolbox, the
' EnOcean compilation methods and the EnOcean device resource type. The device template is
' supplied from an embedded XML resource.
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean
Imports Braretix.Gpl.Model.Toolboxes

Namespace Model.Platforms.IP.EnOcean

    Public Class EnOceanPlatformExtension
        Inherits IPPlatformExtension

#Region "Public constructors and destructors"

        Public Sub New(ByVal platform As IPPlatform)
            MyBase.New(platform)
            DefaultToolboxExtensions.Add(New EnOceanToolbox)
            Dim compilation = New Braretix.Gpl.Model.Compilation.IP.EnOcean.EnOceanCompilation()
            compilation.RegisterMethods(Me)
            SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.IP.EnOcean.EnOceanDeviceResource))
        End Sub

        Public Overrides Function GetDeviceTemplateExtension() As String
            Using stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.EnOceanDeviceTemplate.xml")
                ' The upper bound is Length - 1, so the buffer holds exactly Length bytes, which
                ' is the whole stream read in a single call.
                Dim data(CInt(stream.Length - 1)) As Byte

                stream.Read(data, 0, data.Length)
                ' Decoded as UTF-8, and a leading byte-order mark is dropped.
                Return System.Text.Encoding.UTF8.GetString(data).TrimStart(ChrW(&HFEFF))
            End Using
        End Function

#End Region

    End Class

End Namespace
