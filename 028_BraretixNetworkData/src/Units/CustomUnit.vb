Namespace Units
    ''' <summary>
    ''' Every custom unit has the Id Custom, so Unit's = operator treats any two of them as equal.
    ''' </summary>
    Public Class CustomUnit
        Inherits Unit

        ''' <summary>
        ''' Define a Custom unit with a name.
        ''' </summary>
        Public Sub New(name As String, shortName As String)
            MyBase.New(New UnitGroup(), name, shortName, EngineeringUnits.Custom, 1, 0, MeasurementSystem.Metric)
        End Sub

        '''<summary>
        ''' Define a Custom unit with a name, measurement system, scale and offset.
        ''' Once defined, the unit is non-modifiable.
        ''' </summary>
        Public Sub New(name As String, shortName As String, scale As Double, offset As Double, measurementSystem As MeasurementSystem)
            ' The offset is passed through with its fractional part, e.g. 2.5 stays 2.5.
            MyBase.New(New UnitGroup(), name, shortName, EngineeringUnits.Custom, scale, offset, measurementSystem)
        End Sub
    End Class
End Namespace
