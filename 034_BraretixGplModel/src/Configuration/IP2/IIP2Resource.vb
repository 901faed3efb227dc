Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Identity

Namespace Configuration.IP2
    ''' <summary>
    ''' A resource of the IP2 platform: identified by key, configured on the device through
    ''' read, write and delete requests built from its component format parameters.
    ''' </summary>
    Public Interface IIP2Resource
        Inherits IIP2ConfigurationRequestProvider, IIP2ResourceConfigurationDataHandlerProvider, IGfxConfigurableObject, IComponentFormatParameterProvider, IIdentityKeyProvider
    End Interface
End Namespace
