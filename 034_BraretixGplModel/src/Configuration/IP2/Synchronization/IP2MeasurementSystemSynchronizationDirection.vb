' Names the two directions a measurement system sync can take.
Namespace Configuration.IP2.Synchronization
    Public Enum IP2MeasurementSystemSynchronizationDirection

        ToDevice

        FromDevice
    End Enum
End Namespace
