' Modes for a ShortStack lookup table: numeric values or state texts.
Namespace UIPlatforms.ShortStack
Public Enum LookupTableMode
    NumericMode = 0
    StateTextMode = 1
End Enum
End Namespace
