' SmartVue input types valued 0 to 8; the first four are implicit and the rest are set explicitly.
Imports System.ComponentModel

Namespace Configuration.Common
    Public Enum SmartVueInputType
        <Description("SpaceTemp")>
        SpaceTemp

        <Description("Humidity")>
        Humidity

        <Description("CO2")>
        CO2

        <Description("Motion")>
        Motion
        <Description("Light")>
        Light = 4
        <Description("OnOff")>
        OnOff = 5
        <Description("LightFlow")>
        LightFlow = 6
        ''' <summary>
        ''' Sensor_Input is the last member with a Description; SmartVueInput at 8 has none.
        ''' </summary>
        <Description("Sensor Input")>
        Sensor_Input = 7
        ' Bacnet configurator names
        SmartVueInput = 8
    End Enum
End Namespace
