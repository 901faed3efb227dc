' Multi-sensor network values, numbered implicitly 0 to 2 in declaration order.
Namespace Configuration.ShortStack
    Public Enum MultiSensorNetworkValueType
        SensorTemperature
        SensorLuxLevel
        RemoteTemperature
    End Enum
End Namespace
