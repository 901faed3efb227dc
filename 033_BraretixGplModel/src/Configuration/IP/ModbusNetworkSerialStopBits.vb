' Modbus serial stop bit counts, where each value equals its count of 1 or 2.
Imports System.ComponentModel

Namespace Configuration.IP

    Public Enum ModbusNetworkSerialStopBits As Integer

        <Description("1")> Bits1 = 1
        <Description("2")> Bits2 = 2

    End Enum

End Namespace
