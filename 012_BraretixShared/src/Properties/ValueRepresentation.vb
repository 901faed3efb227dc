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
  End Enum
End Namespace
#End Region
