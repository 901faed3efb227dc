' Numbers the internal values a SmartSense device exposes, with display text; codes 0 to 4 are the
' ones SmartSenseInputType links to, and 5 to 7 are unassigned.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
  Public Enum SmartSenseInternalValues
    <Description("Temperature")> Temperature = 0
    <Description("Humidity")> Humidity = 1
    <Description("CO2")> CO2Level = 2
    <Description("Motion")> Motion = 3
    <Description("Lux")> Lux = 4
    <Description("Elevation")> Elevation = 8
    <Description("DateTime")> DateTime = 9
  End Enum
End Namespace
