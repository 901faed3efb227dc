Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Marks the project resources of a SmartSense device (common, module and configuration
  ''' resources), so they can be listed together from the resource manager.
  ''' </summary>
  Public Interface ISmartSenseResource

  End Interface

End Namespace
