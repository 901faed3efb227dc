' Modes for a BACnet lookup table: numeric values or state texts.
Namespace UIPlatforms.Bacnet
Public Enum LookupTableMode
    NumericMode = 0
    StateTextMode = 1
End Enum
End Namespace
