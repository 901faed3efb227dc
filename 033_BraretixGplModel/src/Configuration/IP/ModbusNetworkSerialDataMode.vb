' Serial framing mode for Modbus, where RTU, at value 0, is the only member.
Imports System.ComponentModel

Namespace Configuration.IP

    Public Enum ModbusNetworkSerialDataMode As Integer

        <Description("RTU")> RTU = 0
    End Enum

End Namespace
