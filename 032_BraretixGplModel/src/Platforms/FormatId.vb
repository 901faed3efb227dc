Namespace Platforms
  Public Enum FormatId
    ' Do not start from (0) because this is a reserved number in  Drf
    LonFormat = 1             ' 1  Long format type (ex: 2 digits after comma = real type)
    LonEnumerationFormat      ' 2
    ''' <summary>
    ''' Later members follow implicitly, from EnumerationFormat 3 to EngineeringUnitFormat 6.
    ''' </summary>
    EnumerationFormat
    TextFormat
    BooleanFormat
    EngineeringUnitFormat
  End Enum
End Namespace
