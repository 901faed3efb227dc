Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' OnOff is 2 here, while On/Off is 0 in SmartSenseLightMode.
  ''' </summary>
  Public Enum SmartSenseFanSpeedMode
    <Description("Level")> Level = 0
    <Description("Analog")> Analog = 1
    <Description("On/Off")> OnOff = 2
  End Enum
End Namespace
