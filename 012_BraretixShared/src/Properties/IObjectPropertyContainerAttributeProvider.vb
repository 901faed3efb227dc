Namespace Properties
  ''' <summary>
  ''' Supplies attributes for a type of property container and for the properties of a container.
  ''' </summary>
  Public Interface IObjectPropertyContainerAttributeProvider

    Function CanProvide(ByVal objectType As Type) As Boolean
    Function ProvideTypeAttributes(ByVal objectType As Type) As DynamicAttributeCollection
    Function ProvidePropertiesAttributes(ByVal container As IObjectPropertyContainer) As DynamicAttributesDictionary(Of ObjectProperty)

  End Interface
End Namespace
