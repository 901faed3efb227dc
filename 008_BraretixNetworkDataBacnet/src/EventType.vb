''' <summary>
''' Event types by numeric code; the values skip 6 and 7.
''' </summary>
Public Enum EventType
    ChangeOfBitstring = 0
    ChangeOfState = 1
    ChangeOfValue = 2
    CommandFailure = 3
    FloatingLimit = 4
    OutOfRange = 5
    ChangeOfLifeSafety = 8
    Extended = 9
    BufferReady = 10
    UnsignedRange = 11
End Enum
