Imports Braretix.Shared.Properties
Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a smartsense object that uses a configuration
  ''' </summary>
  Public Interface ISmartSenseConfigurationResourceUser

    ''' <summary>
    ''' Gets the name of the object.
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' Gets the property holding the reference to the configuration 
    ''' </summary>
    ReadOnly Property Configuration() As GenericProperty(Of Integer)

  End Interface
End Namespace
