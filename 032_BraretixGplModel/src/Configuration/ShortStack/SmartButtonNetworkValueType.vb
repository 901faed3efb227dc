' Smart button network values, numbered implicitly 0 to 4 in declaration order.
Namespace Configuration.ShortStack
    Public Enum SmartButtonNetworkValueType
        Temperature
        DigitalInput1
        DigitalInput2
        DigitalInput3
        DigitalInput4
    End Enum
End Namespace
