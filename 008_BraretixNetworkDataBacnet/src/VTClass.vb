''' <summary>
''' Numbers terminal types 0 to 6, with 0 as the default terminal.
''' </summary>
Public Enum VTClass
    DefaultTerminal = 0
    AnsiX364 = 1
    DecVt52 = 2
    DecVt100 = 3
    DecVt220 = 4
    Hp70094 = 5
    Ibm3130 = 6
End Enum
