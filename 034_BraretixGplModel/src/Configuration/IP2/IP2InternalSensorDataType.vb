Namespace Configuration.IP2
    ''' <summary>
    ''' Represents the data type of the internal sensor.
    ''' </summary>
    Public Enum IP2InternalSensorDataType
        ''' <summary>
        ''' The internal sensor value is a numeric floating point type.
        ''' </summary>
        Numeric
        ''' <summary>
        ''' The internal sensor value is a boolean type.
        ''' </summary>
        [Boolean]
        ''' <summary>
        ''' The internal sensor value is an enumeration type.
        ''' </summary>
        Enumeration
    End Enum
End Namespace
