Namespace Tools
    ''' <summary>
    ''' The character sets a string value is encoded with, numbered as the BACnet character sets.
    ''' </summary>
    Public Enum CharacterEncoding
        UTF8 = 0
        ISO10646UCS2 = 4
        ISO88591 = 5
    End Enum
End Namespace
