Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents a SmartSense object that has a limit.
  ''' </summary>
  Public Interface ISmartSenseLimits

    ''' <summary>
    ''' Gets the limit of this object.
    ''' </summary>
    ReadOnly Property LimitsProperty As Braretix.Shared.Properties.GenericProperty(Of SmartSenseLimits)

    ''' <summary>
    ''' Gets the limit mode of this object.
    ''' </summary>
    ReadOnly Property LimitMode() As Braretix.Shared.Properties.GenericProperty(Of SmartSenseLimitMode)

  End Interface
End Namespace
