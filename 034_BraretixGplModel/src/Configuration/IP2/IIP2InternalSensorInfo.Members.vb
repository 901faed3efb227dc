' Declares the descriptive members of an internal sensor: its identity, data type, SI and US
' engineering units, enumeration key and name, state texts keyed by integer value, and whether it
' is visible by default.
Imports Braretix.Network.Data.Units

Namespace Configuration.IP2
    ''' <summary>
    ''' The descriptive members of <see cref="IIP2InternalSensorInfo"/> that its implementers expose.
    ''' </summary>
    Partial Public Interface IIP2InternalSensorInfo
        Property Id As Integer
        Property Key As String
        Property Name As String
        Property DataType As IP2InternalSensorDataType
        Property SiUnit As EngineeringUnits
        Property UsUnit As EngineeringUnits
        Property EnumKey As String
        Property EnumName As String
        Property StateTexts As Dictionary(Of Integer, String)
        Property DefaultVisible As Boolean
    End Interface
End Namespace
