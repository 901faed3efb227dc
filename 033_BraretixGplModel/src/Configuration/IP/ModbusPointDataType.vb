Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Possible data type available for Modbus points.
    ''' </summary>
    Public Enum ModbusPointDataType

        ''' <summary>
        ''' A single binary value.
        ''' </summary>    
        <Description("Binary")> Bit = 0
        ''' <summary>
        ''' A signed 16 bits value.
        ''' </summary>
        <Description("Signed 16 bits")> Int16
        ''' <summary>
        ''' A signed 32 bits value.
        ''' </summary>
        <Description("Signed 32 bits")> Int32
        ''' <summary>
        ''' A signed 64 bits value.
        ''' </summary>
        <Description("Signed 64 bits")> Int64
        ''' <summary>
        ''' An unsigned 16 bits value.
        ''' </summary>
        <Description("Unsigned 16 bits")> UInt16
        ''' <summary>
        ''' An unsigned 32 bits value.
        ''' </summary>
        <Description("Unsigned 32 bits")> UInt32
        ''' <summary>
        ''' A single precision (32 bits) floating point value.
        ''' </summary>
        <Description("Single Precision Floating Point")> Float
        ''' <summary>
        ''' A double precision (64 bits) floating point value.
        ''' </summary>
        <Description("Double Precision Floating Point")> [Double]
        ''' <summary>
        ''' A field of binary value.
        ''' </summary>
        <Description("Binary Set")> BitField
        ''' <summary>
        ''' <b>*Only used with accu collectors*</b>
        ''' </summary>
        <Description("Update State")> Update

        Uint8Field = 10
        Uint16Field = 11
    End Enum
End Namespace
