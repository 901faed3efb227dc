' Names the data types a generic extension register can carry; since None is -1, an unset field
' holds 0, which is Float.
Namespace Configuration.Common
    Public Enum GenericExtensionRegisterDataType
        None = -1
        [Float] = 0
        [Long] = 1
        [ULong] = 2
        [Integer] = 3
        [UInteger] = 4
        [Byte] = 5
        [UByte] = 6
        [Bit] = 7
        [Update] = 8
        BitfieldExtended = 9
    End Enum
End Namespace
