' Lists engineering units with display texts, numbered implicitly from NoUnits 0 to Inches 14.
' SmartVueUnitIcon repeats the same order from 1000, so an icon value is the unit value plus 1000
' (Pascals 5 gives 1005). Reordering the members here breaks that match.
Imports System.ComponentModel

Namespace Configuration.Common
	Public Enum SmartVueUnit
		<Description("No Units")>
		NoUnits = 0
		<Description("Degrees Celsius")>
		DegreesCelsius
		<Description("Degrees Fahrenheit")>
		DegreesFahrenheit
		<Description("Delta Degrees Celsius")>
		DeltaDegreesCelsius
		<Description("Delta Degrees Fahrenheit")>
		DeltaDegreesFahrenheit
		<Description("Pascals")>
		Pascals
		<Description("Inches of Water")>
		InchesWater
		<Description("Liters per Second")>
		LitersSecond
		<Description("Cubic Feet per Minute")>
		CubicFeetMinute
		<Description("Cubic Meters per Hour")>
		CubicMetersHour
		<Description("Parts per Million")>
		PartsMillion
		<Description("Percent")>
		Percent
		<Description("Percent Relative Humidity")>
		PercentRelativeHumidity
		<Description("Centimeters")>
		Centimeters
		<Description("Inches")>
		Inches
	End Enum
End Namespace
