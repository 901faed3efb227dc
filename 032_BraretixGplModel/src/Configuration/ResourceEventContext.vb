Namespace Configuration
''' <summary>
''' Explicit values run from 0 to 2, so ResourceCollection is also the default value.
''' </summary>
Public Enum ResourceEventContext

    ResourceCollection = 0
    ResourceActive = 1
    ResourceIndex = 2

    Creation = 3
    Cut = 4
    Paste = 5
    Reset = 6
    Restore = 7
End Enum
End Namespace
