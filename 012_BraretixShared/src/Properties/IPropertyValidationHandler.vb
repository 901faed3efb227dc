Namespace Properties

  ''' <summary>
  ''' Provides a mechanism to validate the value of a property
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IPropertyValidationHandler

    ''' <summary>
    ''' Read-only, so the validation switch is controlled by the implementer.
    ''' </summary>
    ReadOnly Property PropertyValidatorsEnabled() As Boolean

  End Interface
End Namespace
