' Three backlight levels, Off, Low and High, valued 0, 1 and 2.
Namespace Configuration.Common
    Public Enum SmartVueBacklightLevel
        Off
        Low
        High
    End Enum
End Namespace
