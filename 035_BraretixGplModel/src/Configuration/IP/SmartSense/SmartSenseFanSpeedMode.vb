Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' OnOff is 2 here, while On/Off is 0 in SmartSenseLightMode.
  ''' </summary>
  Public Enum SmartSenseFanSpeedMode
    <Description("Level")> Level = 0
    <Description("Analog")> Analog = 1
    <Description("On/Off")> OnOff = 2
    ' The fan's control modes as the simple configuration offers them, and no fan at all.
    <Description("None")> None = -1
    <Description("Auto")> Auto = 3
    <Description("Manual")> Manual = 4
    <Description("Manual On/Off")> ManualOnOff = 5
  End Enum
End Namespace
