' Whether BACnet units are shown by their full or short name.
Namespace UIPlatforms.Bacnet
Public Enum UnitNameModeDisplay
    FullName = 0
    ShortName = 1
End Enum
End Namespace
