Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a SmartSense object that has a value.
  ''' </summary>
  Public Interface ISmartSenseValueUser

    ''' <summary>
    ''' Gets the name of this object.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Gets the value of this object.
    ''' </summary>
    Function GetValue() As SmartSenseValue
  End Interface
End Namespace
