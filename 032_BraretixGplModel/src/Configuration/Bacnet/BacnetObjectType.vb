' Analog, Binary and MultiState take 0 to 2, and Hidden stands apart at &HFF.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.Bacnet
Public Enum BacnetObjectType
    Analog
    Binary
    MultiState
    Hidden = &HFF
End Enum
End Namespace
