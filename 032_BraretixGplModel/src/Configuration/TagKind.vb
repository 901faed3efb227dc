' Tag value kinds: String 0, Marker 1, Boolean 2, Numeric 3.
Namespace Configuration
Public Enum TagKind

    [String] = 0
    Marker = 1
    [Boolean] = 2
    Numeric = 3

End Enum
End Namespace
