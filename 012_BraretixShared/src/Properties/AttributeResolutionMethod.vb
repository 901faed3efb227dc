Namespace Properties
  ''' <summary>
  ''' Where attributes are looked up: on the type (Static), on the property object (Dynamic),
  ''' in the provider's external dictionaries (External); the flags may be combined.
  ''' </summary>
  <Flags()>
  Public Enum AttributeResolutionMethod
    [Static] = 1
    Dynamic = 2
    External = 4
    [Default] = [Static] Or Dynamic Or External
  End Enum
End Namespace
