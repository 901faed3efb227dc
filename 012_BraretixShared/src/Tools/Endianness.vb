Namespace Tools

  Public Enum Endianness
    ''' <summary>
    ''' LittleEndian is 0, so it is the default for an unset field.
    ''' </summary>
    LittleEndian
    BigEndian
    ' Short names some callers use for the same two orders.
    Little = LittleEndian
    Big = BigEndian
  End Enum

End Namespace
