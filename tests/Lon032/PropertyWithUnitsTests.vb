Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

''' <summary>A value held in base units is written and read in another unit through IPropertyWithUnits (028).</summary>
Public Class PropertyWithUnitsTests

    <Fact>
    Public Sub WritesAndReadsTheBaseValueInAnotherUnit()
        Dim prop As IPropertyWithUnits = New PropertyWithUnits(Of Double)(New Object(), "Setpoint", EngineeringUnits.DegreesCelsius)
        Dim fahrenheit = UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit)

        prop.SetValueFromUnit(68.0, fahrenheit)
        Assert.Equal(20.0, prop.BaseValue, 6)

        prop.FastSetBaseValue(100.0)
        Assert.Equal(212.0, CDbl(prop.GetValueForUnit(fahrenheit)), 6)
    End Sub

End Class
