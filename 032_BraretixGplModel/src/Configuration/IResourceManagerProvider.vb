' Gives access to a ResourceManager.
Namespace Configuration
Public Interface IResourceManagerProvider
    ReadOnly Property ResourceManager() As ResourceManager
End Interface
End Namespace
