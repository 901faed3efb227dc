' Value kinds a sensor property can hold, parsed from its type attribute.
Namespace Configuration.Bacnet
Public Enum BacnetWirelessSensorPropertyType
    Numeric = 0
    [Boolean] = 1
    Text = 2
    [Enum] = 3
    StateTextEnum = 4
End Enum
End Namespace
