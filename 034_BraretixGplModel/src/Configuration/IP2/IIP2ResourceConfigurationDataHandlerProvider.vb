Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object service that can provide a ResourceConfigurationData.
    ''' </summary>
    Public Interface IIP2ResourceConfigurationDataHandlerProvider
        ''' <summary>
        ''' Gets the Configuration Data handler.
        ''' </summary>
        ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler
    End Interface
End Namespace
