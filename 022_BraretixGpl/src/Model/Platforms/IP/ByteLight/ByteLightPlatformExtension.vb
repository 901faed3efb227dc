' Adds ByteLight support to the IP platform. On construction it adds the ByteLight toolbox,
' registers the ByteLight compilation callbacks on itself and declares ByteLightGroupResource as a
' supported resource type. It maps BACnet object identifiers to that resource type, and it
' supplies extra device-template XML read from an embedded assembly resource.
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Imports Braretix.Gpl.Model.Platforms
Imports System.IO
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Network.Data.Bacnet

Namespace Model.Platforms.IP.ByteLight
'*******************************************************************************************************
'GPL for BACnet Class
'Defines an Extension to the Platform for IP
'*******************************************************************************************************

Public Class ByteLightPlatformExtension
	Inherits IPPlatformExtension

	Public Sub New(ByVal platform As IPPlatform)
    ' The base constructor runs first, so the toolbox, compilation and resource collections are
    ' used only after the base class has run.
    MyBase.New(platform)
    MyBase.DefaultToolboxExtensions.Add(New ByteLightToolbox())
    Dim compilation As ByteLightCompilation = New ByteLightCompilation()
    ' The extension passes itself as the StackBasedPlatformExtension whose CompilationMethods
    ' table receives the ByteLightGroup callback.
    compilation.RegisterMethods(Me)
    MyBase.SupportedResourceTypes.Add(GetType(ByteLightGroupResource))
End Sub

	Public Overloads Overrides Function GetResourceTypeFromObjectIdentifier(ByVal identifier As ObjectIdentifier) As Type
    ' Only AnalogOutput objects whose instance falls strictly between the two bounds, 20001
    ' through 20999, map to a ByteLight group. For example, 20500 maps to the group type, while
    ' 20000, 21000, or any other object type returns Nothing.
    If identifier.ObjectType = ObjectType.AnalogOutput AndAlso identifier.InstanceId > 20000 AndAlso identifier.InstanceId < 21000 Then
        Return GetType(ByteLightGroupResource)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Extends the default DeviceTemplate with Platform defined objects
  ''' </summary>
  Public Overrides Function GetDeviceTemplateExtension() As String
    ' The name must match the embedded resource exactly; GetManifestResourceStream returns Nothing
    ' when no resource has that name.
    Using templateStream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.ByteLightDeviceTemplate.xml")
      Dim res() As Byte = New Byte(templateStream.Length - 1) {}
      templateStream.Read(res, 0, res.Length)
      ' Decoded as UTF-8, and a leading byte-order mark is dropped.
      Return System.Text.Encoding.UTF8.GetString(res).TrimStart(ChrW(&HFEFF))
    End Using
  End Function

End Class
End Namespace
