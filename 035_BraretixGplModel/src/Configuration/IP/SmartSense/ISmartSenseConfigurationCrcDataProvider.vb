Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Defines an interface to be implemented by conainers objects holding an instance of the <see cref="SmartSenseConfigurationCrcData"/> 
  ''' </summary>
  Public Interface ISmartSenseConfigurationCrcDataProvider

    ''' <summary>
    ''' Gets a value indicating whether the object is currently performing a configuration CRC computation.
    ''' </summary>
    ReadOnly Property IsComputingConfigurationCrcData() As Boolean

    ''' <summary>
    ''' Returns the configuration crc that represents this object.
    ''' </summary>
    Function GetConfigurationCrcData() As String

  End Interface

End Namespace
