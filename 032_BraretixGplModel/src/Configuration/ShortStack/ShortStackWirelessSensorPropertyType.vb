' Value kinds for a ShortStack sensor property; this enum has no StateTextEnum.
Namespace Configuration.ShortStack
Public Enum ShortStackWirelessSensorPropertyType
    Numeric = 0
    [Boolean] = 1
    Text = 2
    [Enum] = 3
End Enum
End Namespace
