' Signed integers take 0 to 3 and unsigned integers 4 to 7, each by width, and 8 and 9 are the
' reals.
Namespace Configuration
Public Enum ScalarPropertyType

    SignedInteger8Bits = 0
    SignedInteger16Bits = 1
    SignedInteger32Bits = 2
    SignedInteger64Bits = 3
    UnsignedInteger8Bits = 4
    UnsignedInteger16Bits = 5
    UnsignedInteger32Bits = 6
    UnsignedInteger64Bits = 7
    Real32Bits = 8
    Real64Bits = 9

End Enum
End Namespace
