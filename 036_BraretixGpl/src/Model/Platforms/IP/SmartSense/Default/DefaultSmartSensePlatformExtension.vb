Imports System.ComponentModel
Imports System.Drawing.Design
Imports Braretix.Shared.ObjectWrite.Xml

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

Namespace Model.Platforms.IP.SmartSense.Default
    ''' <summary>
    ''' Provides a standard platform extension for GPL device having a SmartSense interface.
    ''' </summary>
    ''' <remarks>
    ''' It should be used as a base class for SmartSense extension of new products.
    ''' </remarks>
    Public Class DefaultSmartSensePlatformExtension
        Inherits IPPlatformExtension
        Implements ISmartSensePlatformExtensionAnnex


        ''' <summary>
        ''' Gets the <see cref="SmartSensePlatformExtension" /> structure containing
        ''' all informations about this extension.
        ''' </summary>
        ''' <value>
        ''' The <see cref="SmartSensePlatformExtension" /> structure containing
        ''' all informations about this extension.
        ''' </value>
        ''' <remarks />
        Protected Overridable ReadOnly Property ISmartSensePlatformExtensionAnnex_Extension As SmartSensePlatformExtension Implements ISmartSensePlatformExtensionAnnex.Extension
            Get
                ' FirstOrDefault gives Nothing when the platform has no
                ' SmartSensePlatformExtension, so callers of Extension must handle Nothing. When
                ' several are present, only the first one found is used.
                Return Me.Platform.GetPlatformExtensions().OfType(Of SmartSensePlatformExtension).FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DefaultSmartSensePlatformExtension" /> class.
        ''' </summary>
        ''' <param name="platform">The platform linked to this extension instance.</param>
        ''' <remarks />
        Public Sub New(ByVal platform As IPPlatform)
            MyBase.New(platform)

            ' This overridable call runs inside the base constructor chain, before a derived
            ' class's field initializers and constructor body run. An override must not rely on
            ' state set up there.
            Me.RegisterSupportedResourceTypes()
        End Sub

        ''' <summary>
        ''' Registers the supported resource types.
        ''' </summary>
        ''' <remarks />
        Protected Overridable Sub RegisterSupportedResourceTypes()
            ' A derived extension that overrides this and still calls MyBase keeps both resource
            ' types. One that does not call MyBase replaces them.
            Me.SupportedResourceTypes.Add(GetType(Model.Configuration.IP.SmartSense.Default.SmartSenseSimpleConfigurationResource))
            Me.SupportedResourceTypes.Add(GetType(Model.Configuration.IP.SmartSense.Default.SmartSenseAdvancedConfigurationResource))
        End Sub

        ''' <summary>
        ''' Redefines the SmartSense dynamic ports relative to a device application profile.
        ''' </summary>
        ''' <param name="block">The block to update.</param>
        ''' <param name="resource">The SmartSense module resource containing the updated device ports.</param>
        ''' <param name="creationInfo">The ports creation informations.</param>
        Public Sub CreateSmartSenseModuleDynamicBlockPorts(ByVal block As SmartSenseModule, ByVal resource As Configuration.IP.SmartSense.SmartSenseModuleResource, ByVal creationInfo As SmartSenseModuleDymanicPortsCreationInfo) Implements ISmartSensePlatformExtensionAnnex.CreateSmartSenseModuleDynamicBlockPorts
            ' A new creator is built on every call and nothing is kept between calls, so each call
            ' works only from the given resource and creation info.
            Dim creator = New Shapes.Blocks.IP.SmartSense.Default.DefaultSmartSenseModuleDynamicPortCreator(block, creationInfo)
            creator.CreateDynamicPorts(resource)
        End Sub


        ''' <summary>
        ''' Registers template components specific to this platform extension.
        ''' </summary>
        ''' <param name="template">The template in which components are registered.</param>
        ''' <remarks />
        Public Overrides Sub RegisterTemplateComponents(template As DeviceTemplate)
            MyBase.RegisterTemplateComponents(template)

            ' Base registrations are made first. The name "smartsensesimpleconfiguration" is the
            ' key that device templates use to reach this component.
            template.RegisterComponentForName("smartsensesimpleconfiguration", GetType(SmartSenseSimpleConfigurationComponent))
        End Sub

    End Class

End Namespace
