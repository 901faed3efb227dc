' Field types by code. Whole integers use 0 to 2 and 8 to 10. In bit fields the value encodes the
' width: unsigned N-bit is 15 + N and signed N-bit is 23 + N, so Unsigned3Bit is 18 and Signed8Bit
' is 31.
Namespace Configuration.ShortStack
    Public Enum NetworkVariableFieldType
        UnsignedShort = 0
        UnsignedLong = 1
        UnsignedQuad = 2
        SignedShort = 8
        SignedLong = 9
        SignedQuad = 10
        Float = 14
        DoubleFloat = 15
        Unsigned1Bit = 16
        Unsigned2Bit = 17
        Unsigned3Bit = 18
        Unsigned4Bit = 19
        Unsigned5Bit = 20
        Unsigned6Bit = 21
        Unsigned7Bit = 22
        Unsigned8Bit = 23
        Signed1Bit = 24
        Signed2Bit = 25
        Signed3Bit = 26
        Signed4Bit = 27
        Signed5Bit = 28
        Signed6Bit = 29
        Signed7Bit = 30
        Signed8Bit = 31
    End Enum
End Namespace
