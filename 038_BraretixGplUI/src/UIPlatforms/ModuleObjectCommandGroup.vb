' Groups of module object commands numbered 0 to 13. Most members carry their display text in an
' attribute.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms
Public Enum ModuleObjectCommandGroup
    <GroupDisplayName("Sensor Space Temperature")> MultiSensorSpaceTemp = 0
    <GroupDisplayName("Sensor Lux Level")> MultiSensorIlluminance = 1
    <GroupDisplayName("Remote Space Temperature")> MultiSensorRemoteSpaceTemp = 2
    <GroupDisplayName("Sensor Motion")> MultiSensorMotion = 3
    ''' <summary>
    ''' These four members use GroupEnumItem, which pairs a label with a SmartVueInputType value
    ''' instead of a plain group display name.
    ''' </summary>
    <GroupEnumItem("Space Temperature", SmartVueInputType.SpaceTemp)> CommSensorSpaceTemp = 4
    <GroupEnumItem("Humidity", SmartVueInputType.Humidity)> CommSensorHumidity = 5
    <GroupEnumItem("CO2", SmartVueInputType.CO2)> CommSensorCO2 = 6
    <GroupEnumItem("Motion", SmartVueInputType.Motion)> CommSensorMotion = 7
    <GroupDisplayName("Translation")> SunblindOutputTranslation = 8
    <GroupDisplayName("Rotation")> SunblindOutputRotation = 9
    ''' <summary>
    ''' The last four members have no display attribute.
    ''' </summary>
    LightOutput = 10
    LightAndSunblindInput = 11
    Wireless = 12
    DiagnosticModule = 13
End Enum
End Namespace
