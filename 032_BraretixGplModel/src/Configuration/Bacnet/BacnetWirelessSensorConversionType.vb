Namespace Configuration.Bacnet
''' <summary>
''' Unassigned is -1 so that it stays distinct from Linear, which is this enum's default value, 0.
''' </summary>
Public Enum BacnetWirelessSensorConversionType
    Unassigned = -1

    ''' <summary>
    ''' Linear sensor
    ''' </summary>
    ''' <remarks>Linear sensor</remarks>
    Linear = 0

    ''' <summary>
    ''' Digital-bouton sensor.
    ''' </summary>
    ''' <remarks>Digital-bouton sensor.</remarks>
    Digital = 1

    ''' <summary>
    ''' Multi-Range sensor.
    ''' </summary>
    ''' <remarks>Multi-Range sensor.</remarks>
    MultiRange = 2
End Enum
End Namespace
