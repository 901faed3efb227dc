Namespace Configuration
''' <summary>
''' Explicit values run from 0 to 2, so ResourceCollection is also the default value.
''' </summary>
Public Enum ResourceEventContext

    ResourceCollection = 0
    ResourceActive = 1
    ResourceIndex = 2
    ConfigFileLoading = 3

End Enum
End Namespace
