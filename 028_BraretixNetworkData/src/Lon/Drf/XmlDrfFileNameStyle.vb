' Two choices, numbered 0 and 1, for how XML DRF files are named.
Namespace Lon.Drf
Public Enum XmlDrfFileNameStyle
    DrfSetName = 0
    ScopeAndProgram = 1
End Enum
End Namespace
