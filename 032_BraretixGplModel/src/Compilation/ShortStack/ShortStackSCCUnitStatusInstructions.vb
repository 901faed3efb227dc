' Seven unit status fields, numbered 0 to 6 in declaration order.
Namespace Compilation.ShortStack
Public Enum ShortStackSCCUnitStatusInstructions
    Mode = 0
    HeatOutputPrimary = 1
    HeatOutputSecondary = 2
    CoolOutput = 3
    EconOutput = 4
    FanOutput = 5
    InAlarm = 6
End Enum
End Namespace
