' Chooses the string form for compiled output: binary, XML or JSON.
Namespace Configuration.Common
Public Enum SmartVueStringFormat
    BinaryString
    XmlString
    JsonString
End Enum
End Namespace
