' ASCII is 0 and UTF8 is 1.
Namespace Configuration
Public Enum CharacterEncoding

    ASCII
    UTF8

End Enum
End Namespace
