' Adapts the default SmartSense platform extension to IP2. When a platform is given, its surrogate
' resolver learns this assembly. The extension advertises the IP2 simple configuration resource
' and maps the IP SmartSense common and simple resources to their JSON writers. It also binds the
' "smartsensesimpleconfiguration" template name to the IP2 component and reads its device template
' from an embedded XML resource. The annex extension is the first IP2 SmartSense extension found
' on the platform, or Nothing when there is none.
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default
Imports Braretix.Gpl.Model.Configuration.Synchronization.SmartSense.IP2
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.SmartSense.Default.IP2
Public Class IP2DefaultSmartSensePlatformExtension
    Inherits Platforms.IP.SmartSense.Default.DefaultSmartSensePlatformExtension

    Protected Overrides ReadOnly Property ISmartSensePlatformExtensionAnnex_Extension As Platforms.IP.SmartSense.SmartSensePlatformExtension
        Get
            Return DirectCast(Me.Platform, Platforms.Platform).GetPlatformExtensions.OfType(Of Platforms.IP2.SmartSense.IP2SmartSensePlatformExtension)().FirstOrDefault
        End Get
    End Property

#Region "constructor"
    Public Sub New(platform As Platforms.IP.IPPlatform)
        MyBase.New(platform)
        ' A null platform still reaches the base constructor but skips the registration.
        If platform IsNot Nothing Then
            '' Register used assembly so types and factories
            DirectCast(platform, Platforms.Platform).InheritedTypesSurrogateResolver.Register(System.Reflection.Assembly.GetExecutingAssembly)
        End If
    End Sub
#End Region

#Region "resources"

    ''' <summary>
    ''' Adds only the IP2 simple configuration type and does not call the base, so no other type is
    ''' registered here.
    ''' </summary>
    Protected Overrides Sub RegisterSupportedResourceTypes()
        '' Resource used to configure simple states
        Me.SupportedResourceTypes.Add(GetType(IP2SmartSenseSimpleConfigurationResource))
    End Sub

#End Region

#Region "Device Template"

    ''' <summary>
    ''' Returns the template as string.
    ''' </summary>
    Public Overrides Function GetDeviceTemplateExtension() As String
        Dim xml As String

        Using s As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.IP2SmartSenseDefaultDeviceTemplate.xml")
            ' The buffer is sized to the stream length for a single Read call; a length of 0 gives
            ' an empty array and an empty string.
            Dim buffer(s.Length - 1) As Byte
            s.Read(buffer, 0, buffer.Length)
            ' The template is decoded as UTF-8, and a leading byte-order mark is dropped.
            xml = System.Text.Encoding.UTF8.GetString(buffer).TrimStart(ChrW(&HFEFF))
        End Using
        Return xml
    End Function

#End Region

#Region "Json Writers"
    ''' <summary>
    ''' Registers Json Object Writers.
    ''' </summary>
    Public Overrides Sub RegisterConfigurationDefaultWriters(resolver As ObjectWriterResolver)
        ' The base writers are registered first, and the two SmartSense writers are then added to
        ' the same resolver.
        MyBase.RegisterConfigurationDefaultWriters(resolver)
        '' Used to write SmartSense common resource
        resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseConfigurationResource), GetType(IPSmartSenseConfigurationResourceJsonWriter))

        '' Used to write SmartSense Simple Room resource
        resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.Default.SmartSenseSimpleConfigurationResource), GetType(IPSmartSenseSimpleConfigurationResourceJsonWriter))
    End Sub
#End Region


#Region "Register components"
    Public Overrides Sub RegisterTemplateComponents(template As DeviceTemplate)
        MyBase.RegisterTemplateComponents(template)
        template.RegisterComponentForName("smartsensesimpleconfiguration", GetType(IP2SmartSenseSimpleConfigurationComponent))
    End Sub

#End Region

End Class
End Namespace
