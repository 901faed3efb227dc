' Command priorities 1 to 16, with 0 kept as Invalid. Each member carries a Description attribute
' whose text pairs the number with a label.
Imports System.ComponentModel

Public Enum CommandPriority
    <Description("Invalid")> Invalid = 0
    <Description("1 - Manual Life Safety")> ManualLifeSafety = 1
    <Description("2 - Automatic Life Safety")> AutomaticLifeSafety = 2
    <Description("3 - Available")> Available3 = 3
    <Description("4 - Available")> Available4 = 4
    <Description("5 - Critical Equipment Control")> CriticalEquipmentControl = 5
    <Description("6 - Minimum On Off")> MinimumOnOff = 6
    <Description("7 - Available")> Available7 = 7
    <Description("8 - Manual Operator")> ManualOperator = 8
    <Description("9 - Available")> Available9 = 9
    <Description("10 - Available")> Available10 = 10
    <Description("11 - Available")> Available11 = 11
    <Description("12 - Available")> Available12 = 12
    <Description("13 - Available")> Available13 = 13
    ''' <summary>
    ''' Members 14 and 16 keep Available-style names, but their labels read Program MSTP and Program
    ''' IP.
    ''' </summary>
    <Description("14 - Program MSTP")> Available14 = 14
    <Description("15 - Available")> Available15 = 15
    <Description("16 - Program IP")> Available16 = 16
End Enum
