Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a SmartSense object that has a custom action.
  ''' </summary>
  Public Interface ISmartSenseCustomActionUser

    ''' <summary>
    ''' Gets the name of this object.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Gets the custom action of this object.
    ''' </summary>
    Function GetCustomAction() As SmartSenseCustomAction
  End Interface
End Namespace
