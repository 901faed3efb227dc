' Bar values rise from -98 to -50, while Undefined sits far below at -255.
Namespace Configuration.Common
Public Enum EnOceanDeviceRSSIBarRange As Integer
    Undefined      = -255
    OneBar      = -98
    TwoBars     = -85
    TreeBars    = -73
    FourBars    = -62
    FiveBars    = -50
End Enum
End Namespace
