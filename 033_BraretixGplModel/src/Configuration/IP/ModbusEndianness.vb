Namespace Configuration.Modbus

    ''' <summary>
    ''' Byte order of a generic extension register, as held in the Endianness attribute of the
    ''' extension's register description. Little and Big follow Tools.Endianness (0 and 1).
    ''' </summary>
    Public Enum ModbusEndianness
        Little = 0
        Big = 1
        LittleWordSwap = 2
        BigWordSwap = 3
    End Enum

End Namespace
