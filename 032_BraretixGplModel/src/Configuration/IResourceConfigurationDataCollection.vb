' Configuration data made of a list of further configuration data items.
Namespace Configuration
Public Interface IResourceConfigurationDataCollection
    Inherits IResourceConfigurationData

    ReadOnly Property Data As List(Of IResourceConfigurationData)

End Interface
End Namespace
