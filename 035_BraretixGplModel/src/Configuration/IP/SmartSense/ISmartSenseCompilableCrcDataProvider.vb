Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Defines an interface to be implemented by conainers objects holding an instance of the <see cref="SmartSenseCompilableCrcData"/> 
  ''' </summary>
  Public Interface ISmartSenseCompilableCrcDataProvider

    ''' <summary>
    ''' Gets a value indicating whether the object is currently performing a compilable CRC computation.
    ''' </summary>
    ReadOnly Property IsComputingCompilableCrcData() As Boolean

    ''' <summary>
    ''' Gets the configuration revision number.
    ''' </summary>
    ReadOnly Property ConfigurationRevisionNumber() As UInt32

    ''' <summary>
    ''' Returns the compilable crc that represents this object.
    ''' </summary>
    Function GetCompilableCrcData() As String
  End Interface

End Namespace
