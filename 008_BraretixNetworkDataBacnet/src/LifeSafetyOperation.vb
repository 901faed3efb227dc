''' <summary>
''' Life safety operations from None at 0 to UnsilenceVisual at 9, with no gaps.
''' </summary>
Public Enum LifeSafetyOperation
    None = 0
    Silence = 1
    SilenceAudible = 2
    SilenceVisual = 3
    Reset = 4
    ResetAlarm = 5
    ResetFault = 6
    Unsilence = 7
    UnsilenceAudible = 8
    UnsilenceVisual = 9
End Enum
