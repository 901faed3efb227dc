Namespace Configuration.Common
''' <summary>
''' Explicitly backed by Integer. Values run from 0 to 4 in declaration order.
''' </summary>
Public Enum EnOceanDeviceInputPropertyType As Integer
    Numeric
    [Boolean]
    Text
    [Enum]
    StateTextEnum
End Enum
End Namespace
