' Plugs SmartSense support into an IP platform: its toolbox, its compilation methods, its three
' resource types, two reference-analysis handlers, a device-template component and an embedded
' device-template XML. The constructor registers the toolbox, the compiler and the resource types
' through overridable methods, so a subclass can replace any of them. Block port creation runs
' this extension's creator first and then every SmartSense annex registered on the same platform.
Imports System.IO
Imports Braretix.Gpl.Model.Compilation.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Ins
Imports Braretix.Gpl.Model.Outs
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

Namespace Platforms.IP.SmartSense
  Public Class SmartSensePlatformExtension
    Inherits IPPlatformExtension

    ''' <summary>
    ''' Registration order is fixed here; overrides run before a subclass constructor body, so they
    ''' must not rely on fields that body sets.
    ''' </summary>
    Public Sub New(platform As IPPlatform)
      MyBase.New(platform)
      Me.RegisterToolboxes()
      Me.RegisterCompiler()
      Me.RegisterSupportedResourceTypes()
    End Sub

    Protected Overridable Sub RegisterToolboxes()
      ' Default toolboxes of the plaform.
      Me.DefaultToolboxExtensions.Add(New SmartSenseToolbox())
    End Sub

    Protected Overridable Sub RegisterCompiler()
      Dim compiler As SmartSenseCompilation = New SmartSenseCompilation()
      compiler.RegisterMethods(Me)
    End Sub

    Protected Overridable Sub RegisterSupportedResourceTypes()
      Me.SupportedResourceTypes.Add(GetType(SmartSenseCommonResource))
      Me.SupportedResourceTypes.Add(GetType(SmartSenseModuleResource))
      Me.SupportedResourceTypes.Add(GetType(SmartSenseObjectResource))
    End Sub

    Public Overrides Function GetDeviceTemplateExtension() As String
      Dim xml As String
      Using stream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.SmartSenseDeviceTemplate.xml")
        ' An upper bound of Length - 1 gives exactly Length bytes, so a 2,048-byte resource yields
        ' indices 0 to 2,047, read with a single Read call.
        Dim buffer(CInt(stream.Length - 1)) As Byte
        stream.Read(buffer, 0, buffer.Length)
        ' Decoded as UTF-8, and a leading byte-order mark is dropped.
        xml = System.Text.Encoding.UTF8.GetString(buffer).TrimStart(ChrW(&HFEFF))
      End Using
      Return xml
    End Function

    Public Overrides Function GetResourceTypeFromObjectIdentifier(identifier As Network.Data.Bacnet.ObjectIdentifier) As Type
      ' Only analog or binary input objects whose instance number lies inclusively between the
      ' SmartSenseObjectResource bounds map here, and the surrogate resolver may return a type
      ' derived from it; anything else yields Nothing.
      If {Network.Data.Bacnet.ObjectType.AnalogInput, Network.Data.Bacnet.ObjectType.BinaryInput}.Contains(identifier.ObjectType) AndAlso identifier.InstanceId >= SmartSenseObjectResource.MinIdentifier AndAlso identifier.InstanceId <= SmartSenseObjectResource.MaxIdentifier Then
        Return Me.Platform.InheritedTypesSurrogateResolver.Resolve(GetType(SmartSenseObjectResource))
      End If

      Return Nothing
    End Function

    Public Sub CreateSmartSenseModuleDynamicBlockPorts(block As SmartSenseModule, resource As SmartSenseModuleResource, creationInfo As SmartSenseModuleDymanicPortsCreationInfo)

      Dim portCreator = New SmartSenseModuleDynamicPortCreator(block, creationInfo)
      portCreator.CreateDynamicPorts(resource)

      ' Each ISmartSensePlatformExtensionAnnex on the platform adds its own ports after the base
      ' creator, with the same block, resource and creation info.
      For Each annex As ISmartSensePlatformExtensionAnnex In Me.Platform.GetPlatformExtensions().OfType(Of ISmartSensePlatformExtensionAnnex)
        annex.CreateSmartSenseModuleDynamicBlockPorts(block, resource, creationInfo)
      Next
    End Sub

    Public Overrides Sub RegisterReferenceAnalysisHandlers(ByVal analyzer As ReferenceAnalyzer)
      MyBase.RegisterReferenceAnalysisHandlers(analyzer)
      analyzer.RegisterAnalysisHandler(New IPSmartSenseAssociationRelationReferenceAnalysisHandler())
      analyzer.RegisterAnalysisHandler(New IPSmartSenseCommonResourceReferenceAnalysisHandler())
    End Sub

    Public Overrides Sub RegisterTemplateComponents(ByVal template As DeviceTemplate)
      MyBase.RegisterTemplateComponents(template)

      ' Template elements named smartsensemodule are handled by
      ' SmartSenseModuleDeviceFileComponent.
      template.RegisterComponentForName("smartsensemodule", GetType(SmartSenseModuleDeviceFileComponent))
    End Sub

  End Class
End Namespace
