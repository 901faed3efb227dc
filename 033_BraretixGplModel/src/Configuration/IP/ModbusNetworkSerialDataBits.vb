' Serial data bit counts for Modbus, where each value equals its count, so casting yields 5 to 8
' directly.
Imports System.ComponentModel

Namespace Configuration.IP

    Public Enum ModbusNetworkSerialDataBits As Integer
        <Description("5")> Bits5 = 5
        <Description("6")> Bits6 = 6
        <Description("7")> Bits7 = 7
        <Description("8")> Bits8 = 8
    End Enum

End Namespace
