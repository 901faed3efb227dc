' Event contexts numbered 0 to 8; values 4 to 8 name editing actions.
Namespace Configuration
Public Enum ResourceEventContext

    ResourceCollection = 0
    ResourceActive = 1
    ResourceIndex = 2
    ConfigFileLoading = 3

    Creation = 4
    Cut = 5
    Paste = 6
    Reset = 7
    Restore = 8
End Enum
End Namespace
