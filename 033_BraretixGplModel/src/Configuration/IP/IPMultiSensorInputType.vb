' Lists the input kinds of a multi-sensor, with display text from Description attributes and
' implicit values 0 to 3.
Imports System.ComponentModel

Namespace Configuration.IP

    Public Enum IPMultiSensorInputType
        <Description("Temperature")> SensorTemperature
        <Description("Illuminance")> SensorIlluminance
        <Description("Remote Temperature")> RemoteTemperature
        <Description("Motion")> SensorMotion
    End Enum

End Namespace
