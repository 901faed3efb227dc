#Region "Indicates the possible representations in the property value"

Namespace Properties

  ''' <summary>
  ''' AsNumeric is 0, so an unset field treats the value as numeric.
  ''' </summary>
  Public Enum ValueRepresentation

    ''' <summary>
    ''' Indicates that the value will be treated as numeric value. If it complies to the TypeConverter, the ConvertTo method 
    ''' will return a decimal value
    ''' </summary>
    AsNumeric
    ''' <summary>
    ''' Indicates that the value will be treated as a string value. If it complies to the TypeConverter, the ConvertTo method 
    ''' will return a string value
    ''' </summary>
    AsString
    AsHex
    ''' <summary>
    ''' Forms the IP2 model's resources ask for; the writers treat them as the default form.
    ''' </summary>
    UnitFreeUnsigned
    Normal
    Capability
    NetworkConfigValue
    Raw
    Configuration
    Configured
    Enable
    None
    [ReadOnly]
    RangeRepresentation
    STR
    [WriteOnly]
    [Default]
    Hexadecimal
    ''' <summary>
    ''' Forms the model's view models ask for; the writers treat them as the default form.
    ''' </summary>
    Attribute
    CustomEnum
    DisplayAndModel
    Engineering
    [Enum]
    EnumText
    Enumeration
    HexadecimalNumber
    IntegerValue
    Name
    [String]
    StringRepresentation
    StringValue
    Text
    User
    Value
    ''' <summary>
    ''' Forms the IP model's resources ask for; the writers treat them as the default form.
    ''' </summary>
    Simulator
    Code
    IDLiteral
    ValueOnly
    UseDefaultValueRepresentation
    Strict
    DisplayName
    Unspecified
    ''' <summary>
    ''' Forms the SmartSense model's resources ask for; the writers treat them as the default form.
    ''' </summary>
    Index
    Element
    ''' <summary>
    ''' Forms the platform plug-ins' points ask for; the writers treat them as the default form.
    ''' </summary>
    DefaultRawValue
    Description
    Direct
    Cov
    Number
    ValueMember
  End Enum
End Namespace
#End Region
