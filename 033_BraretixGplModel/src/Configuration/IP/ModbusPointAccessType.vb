Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Possible access type available for Modbus points.
    ''' </summary>
    Public Enum ModbusPointAccessType

        ''' <summary>
        ''' Point's value is read only.
        ''' </summary>
        <Description("Read Only")> [ReadOnly] = 0
        ''' <summary>
        ''' Point's value is both readable and writable.
        ''' </summary>
        <Description("Read Write")> ReadWrite = 1
        ''' <summary>
        ''' Point's value is write only.
        ''' </summary>
        <Description("Write Only")> [WriteOnly] = 2

    End Enum
End Namespace
