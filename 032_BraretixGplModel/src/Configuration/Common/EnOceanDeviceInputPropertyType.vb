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
    ''' <summary>
    ''' Types the IP EnOcean points name for their offsets. No file settles their values: the next ones.
    ''' </summary>
    UInt8
    [String]
End Enum
End Namespace
