Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates

Namespace Configuration.IP2
    ''' <summary>
    ''' A resource configured on an IP2 device through read, write and delete requests.
    ''' </summary>
    Public Interface IIP2ConfigurableResource
        Inherits IIP2ConfigurationRequestProvider, IIP2ResourceConfigurationDataHandlerProvider
    End Interface

    ''' <summary>
    ''' A resource of the IP2 platform: configured on the device through requests built from its
    ''' component format parameters, and identified there by its configuration id.
    ''' </summary>
    Public Interface IIP2Resource
        Inherits IIP2ConfigurableResource, IGfxConfigurableObject, IComponentFormatParameterProvider
    End Interface
End Namespace
