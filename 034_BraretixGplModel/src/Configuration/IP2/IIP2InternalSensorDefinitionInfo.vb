Namespace Configuration.IP2
    ''' <summary>
    ''' Describes an internal sensors definition: the sensors a device model holds.
    ''' </summary>
    Public Interface IIP2InternalSensorDefinitionInfo

        Property Id As Integer

        Property Name As String

        Property DeviceModelType As String

        Property Sensors As IP2InternalSensorInfoCollection

    End Interface
End Namespace
