' Names the sensor inputs a SmartSense device offers and ties each one, through an attribute, to
' an internal value. Values are implicit, so SpaceTemp is 0 and LuxLevel is 4, matching the
' numbers of the internal values they link to.
Imports System.ComponentModel

Namespace Configuration.IP.SmartSense
  Public Enum SmartSenseInputType
    <Description("SpaceTemp")>
    <AssociatedSmartSenseInternalValue(SmartSenseInternalValues.Temperature)>
    SpaceTemp

    <Description("Humidity")>
    <AssociatedSmartSenseInternalValue(SmartSenseInternalValues.Humidity)>
    Humidity

    <Description("CO2")>
    <AssociatedSmartSenseInternalValue(SmartSenseInternalValues.CO2Level)>
    CO2

    <Description("Motion")>
    <AssociatedSmartSenseInternalValue(SmartSenseInternalValues.Motion)>
    Motion

    <Description("Illuminance")>
    <AssociatedSmartSenseInternalValue(SmartSenseInternalValues.Lux)>
    LuxLevel
  End Enum
End Namespace
