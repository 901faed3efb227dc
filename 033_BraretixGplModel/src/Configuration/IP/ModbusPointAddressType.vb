Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Possible address Type available for Modbus points.
    ''' </summary>
    Public Enum ModbusPointAddressType

        ''' <summary>
        ''' Address of point is expressed in Hexadecimal.
        ''' </summary>
        <Description("Hexadecimal")> Hex = 0
        ''' <summary>
        ''' Address of point is expressed in Decimal.
        ''' </summary>
        <Description("Decimal")> [Decimal] = 1
        ''' <summary>
        ''' Address of point is expressed in Modbus notation (Base 1).
        ''' </summary>
        <Description("Modbus")> Modbus = 2

        ''' <summary>
        ''' Address of point is expressed in IEC 61131 notation.
        ''' </summary>
        <Description("IEC 61131")> IEC61131 = 3
    End Enum
End Namespace
