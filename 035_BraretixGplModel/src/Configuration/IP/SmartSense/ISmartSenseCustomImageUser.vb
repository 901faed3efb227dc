Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a SmartSense object that has a custom image.
  ''' </summary>
  Public Interface ISmartSenseCustomImageUser

    ''' <summary>
    ''' Gets the name of this object.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Gets the custom image of this object.
    ''' </summary>
    Function GetCustomImage() As SmartSenseCustomImage
  End Interface
End Namespace
