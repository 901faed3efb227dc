' Whether ShortStack units are shown by their full or short name.
Namespace UIPlatforms.ShortStack
Public Enum UnitNameModeDisplay
    FullName = 0
    ShortName = 1
End Enum
End Namespace
