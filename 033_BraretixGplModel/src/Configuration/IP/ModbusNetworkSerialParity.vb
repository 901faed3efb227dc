' Serial parity choices for Modbus, with None as the zero default.
Namespace Configuration.IP

    Public Enum ModbusNetworkSerialParity As Integer

        None = 0
        Odd = 1
        Even = 2

    End Enum

End Namespace
