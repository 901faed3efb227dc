Imports System.ComponentModel
Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Lists the different types of limits available.
  ''' </summary>
  Public Enum SmartSenseLimitType

    ''' <summary>
    ''' Static limit
    ''' </summary>
    <Description("Static")>
    [Static] = 0

    ''' <summary>
    ''' Dynamic limit
    ''' </summary>
    <Description("Dynamic")>
    Dynamic = 1

  End Enum

End Namespace
