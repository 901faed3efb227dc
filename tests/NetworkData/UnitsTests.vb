' These tests exercise UnitsManager over the catalogue. Values convert between units of one group,
' and an unknown unit passes a value through unchanged. Units are looked up by id or by symbol. A
' CustomUnit applies its offset.
Imports Braretix.Network.Data.Units

''' <summary>Unit conversion through the units catalogue loaded from EngineeringUnits.xml (028).</summary>
Public Class UnitsTests

    <Fact>
    Public Sub ConvertsBetweenUnitsOfAGroupThroughTheReference()
        ' 212 °F gives 100 °C; -40 is the same reading on both scales; 1.5 minutes times 60 is 90
        ' seconds. The last argument compares to 6 decimal places.
        Assert.Equal(100.0, UnitsManager.ConvertValue(212.0, EngineeringUnits.DegreesFahrenheit, EngineeringUnits.DegreesCelsius), 6)
        Assert.Equal(-40.0, UnitsManager.ConvertValue(-40.0, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit), 6)
        Assert.Equal(90.0, UnitsManager.ConvertValue(1.5, EngineeringUnits.Minutes, EngineeringUnits.Seconds), 6)
    End Sub

    <Fact>
    Public Sub UnknownUnitLeavesTheValueUnchanged()
        ' Custom has no catalogue entry, so 12.5 comes back exactly as given.
        Assert.Equal(12.5, UnitsManager.ConvertValue(12.5, EngineeringUnits.Custom, EngineeringUnits.DegreesCelsius))
    End Sub

    <Fact>
    Public Sub FindsUnitsByIdAndByName()
        Dim celsius = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
        Assert.NotNull(celsius)
        Assert.Equal("Temperature", celsius.Group.Name)
        Assert.Same(celsius, UnitsManager.GetUnit("°c"))
        ' Fahrenheit is the Temperature group's BaseUsUnit, and both lookups return the same
        ' instance.
        Assert.Same(celsius.Group.BaseUsUnit, UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
    End Sub

    <Fact>
    Public Sub CustomUnitConvertsWithItsFractionalOffset()
        Dim shifted As New CustomUnit("Shifted", "sh", 1.0, 0.5, Braretix.Network.Data.MeasurementSystem.Metric)
        ' With 1.0 and 0.5 passed to its constructor, Shifted turns 1.0 into 1.5 against a unit
        ' given only a name and symbol, so the 0.5 is added.
        Assert.Equal(1.5, shifted.ConvertValue(1.0, New CustomUnit("Plain", "pl")), 6)
    End Sub

End Class
