' Light control modes; ByGroup uses -1, apart from the zero-based others.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
  Public Enum SmartSenseLightMode
    <Description("By group")> ByGroup = -1
    <Description("On/Off")> OnOff = 0
    <Description("Dimming")> Dimming = 1
  End Enum
End Namespace
