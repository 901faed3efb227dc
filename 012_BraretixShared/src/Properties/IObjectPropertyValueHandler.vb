Namespace Properties

  Public Interface IObjectPropertyValueHandler

    ''' <summary>
    ''' Provides the method that writes the value of an ObjectProperty in persistent storage at the next occurence
    ''' </summary>
    ''' <param name="prop"></param>
    ''' <remarks></remarks>
    Sub SaveValue(ByVal prop As ObjectProperty)
    ''' <summary>
    ''' Receives the same change arguments that a PropertyValueChanged handler gets.
    ''' </summary>
    Sub NotifyValueChanged(ByVal prop As ObjectProperty, _
                              ByVal changeEvent As PropertyValueChangedEventArgs)
    ''' <summary>
    ''' ReadPropertyValue is the counterpart of SaveValue for the same ObjectProperty.
    ''' </summary>
    Sub ReadPropertyValue(ByVal prop As ObjectProperty)

  End Interface
End Namespace
