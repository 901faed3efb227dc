Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Defines a smartsense object that provides a value manager.
  ''' </summary>
  Public Interface ISmartSenseValueManagerProvider

    ''' <summary>
    ''' Gets the value manager.
    ''' </summary>
    ReadOnly Property ValueManager() As SmartSenseValueManager

  End Interface

End Namespace
