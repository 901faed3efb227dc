Imports System.ComponentModel
Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Lists the different limit modes available.
  ''' </summary>
  Public Enum SmartSenseLimitMode

    ''' <summary>
    ''' Absolute limit mode
    ''' </summary>
    <Description("Absolute")>
    Absolute = 0

    ''' <summary>
    ''' Relative limit mode
    ''' </summary>
    <Description("Relative")>
    Relative = 1

  End Enum

End Namespace
