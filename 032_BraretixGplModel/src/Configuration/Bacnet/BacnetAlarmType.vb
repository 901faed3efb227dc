' None is &HFF, apart from the kinds numbered 0 to 2.
Namespace Configuration.Bacnet
Public Enum BacnetAlarmType
    None        = &HFF
    Analog      = 0
    Binary      = 1
    MultiState  = 2
End Enum
End Namespace
