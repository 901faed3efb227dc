Namespace Asn.Encoding
''' <summary>
''' Context tag numbers by name. A property's context tag is its property identifier number, so
''' ContextTag85 is the tag of present-value.
''' </summary>
Public Enum BacnetTag
    ContextTag0 = 0
    ContextTag7 = 7
    ContextTag17 = 17
    ContextTag28 = 28
    ContextTag31 = 31
    ContextTag35 = 35
    ContextTag36 = 36
    ContextTag39 = 39
    ContextTag40 = 40
    ContextTag72 = 72
    ContextTag74 = 74
    ContextTag81 = 81
    ContextTag85 = 85
    ContextTag87 = 87
    ContextTag103 = 103
    ContextTag104 = 104
    ContextTag110 = 110
    ContextTag111 = 111
    ContextTag113 = 113
    ContextTag130 = 130
    ContextTag168 = 168
    ContextTag353 = 353
End Enum
End Namespace
