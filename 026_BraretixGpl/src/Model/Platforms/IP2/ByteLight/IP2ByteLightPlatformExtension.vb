' Plugs flood network groups into the IP platform. Building the extension registers a toolbox with
' one Flood Network Group element, the compilation methods, the group resource type, and surrogate
' resolution for types in this assembly. It also maps BACnet identifiers back to the group
' resource type and supplies the device template XML embedded in the assembly.
Imports Braretix.Gpl.Model.Configuration.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Network.Data.Bacnet

Namespace Model.Platforms.IP2.ByteLight

    Public Class IP2ByteLightToolbox
        Inherits Toolbox

        Public Sub New()
            Dim group As New ToolboxGroup With {
                .Name = "Flood Network"
            }
            Groups.Add(group)

            group.Elements.Add(New ToolboxElement With {.Name = "Flood Network Group", .Type = GetType(Shapes.Blocks.IP2.ByteLight.IP2ByteLightGroup)})
        End Sub

    End Class

    Public Class IP2ByteLightPlatformExtension
        Inherits IPPlatformExtension

        Public Sub New(platform As IPPlatform)
            MyBase.New(platform)
            DefaultToolboxExtensions.Add(New IP2ByteLightToolbox)
            Dim compilation As New Model.Compilation.IP2.ByteLight.IP2ByteLightCompilation
            compilation.RegisterMethods(Me)

            SupportedResourceTypes.Add(GetType(Configuration.IP2.ByteLight.IP2ByteLightGroupResource))

            ' The null-conditional skips surrogate registration when no platform is given.
            platform?.InheritedTypesSurrogateResolver.Register(System.Reflection.Assembly.GetExecutingAssembly)
        End Sub


        Public Overrides Function GetResourceTypeFromObjectIdentifier(identifier As ObjectIdentifier) As Type
            ' Both bounds are exclusive and match ObjectInstance = Index + 20001. Instance 20001
            ' (index 0) maps to the group resource, while 20000, 21000 and any non-analog-output
            ' type give Nothing.
            If identifier.ObjectType = ObjectType.AnalogOutput AndAlso identifier.InstanceId > 20000 AndAlso identifier.InstanceId < 21000 Then
                Return GetType(Configuration.IP2.ByteLight.IP2ByteLightGroupResource)
            Else
                Return Nothing
            End If
        End Function

        Public Overrides Function GetDeviceTemplateExtension() As String
            Dim extension As String
            Using stream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.IP2ByteLightDeviceTemplate.xml")
                ' A VB array bound is its upper index, so Length - 1 allocates exactly Length
                ' bytes.
                Dim array(CInt(stream.Length - 1)) As Byte
                stream.Read(array, 0, array.Length)
                ' Decoded as UTF-8, and a leading byte-order mark is dropped.
                extension = System.Text.Encoding.UTF8.GetString(array).TrimStart(ChrW(&HFEFF))
            End Using

            Return extension
        End Function

    End Class
End Namespace
