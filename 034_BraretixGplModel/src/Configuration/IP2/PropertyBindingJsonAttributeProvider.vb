Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when an object is written in JSON format.
  ''' </summary>
  Public Class PropertyBindingJsonAttributeProvider
    Inherits BindingJsonAttributeProvider

    ''' <summary>
    ''' Narrows the match to PropertyBinding. All JSON names come from the Binding provider.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(PropertyBinding).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
