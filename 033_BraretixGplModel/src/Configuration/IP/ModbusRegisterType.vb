Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Possible type of Modbus register available for addressing Modbus points.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ModbusRegisterType

        ''' <summary>
        ''' A discrete output coil containing a binary value (read &amp; write)
        ''' </summary>
        <Description("Discrete Output Coil")> Coil
        ''' <summary>
        ''' A discrete input contact containing a binary value (read only).
        ''' </summary>
        <Description("Discrete Input Contact")> DiscreteInput
        ''' <summary>
        ''' An input register containing a 16 bits value (read only).
        ''' </summary>
        <Description("Input Register")> InputRegister
        ''' <summary>
        ''' An analog output holding register containing a 16 bits value (read &amp; write).
        ''' </summary>
        <Description("Analog Output Holding Register")> HoldingRegister

    End Enum

End Namespace
