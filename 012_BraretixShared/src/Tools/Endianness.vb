Namespace Tools

  Public Enum Endianness
    ''' <summary>
    ''' LittleEndian is 0, so it is the default for an unset field.
    ''' </summary>
    LittleEndian
    BigEndian
  End Enum

End Namespace
