' Lists selectable unit icons with display texts in three implicitly numbered runs. Plain units
' run from NoUnits 1000 to Inches 1014, blinking units from 1016 to 1029, and template icons from
' Garden_hide 1030 to UnitTemperature 1045. Within each run a value follows from declaration
' order, so inserting a member shifts every later value in that run.
Imports System.ComponentModel

Namespace Configuration.Common
	<SmartVueSelectableIcon(SmartVueIconCategories.UnitIcons)>
	<Description("Unit")>
	Public Enum SmartVueUnitIcon
		''' <summary>
		''' The numbers 1000 to 1014 overlap SmartVueTemperatureIcon, so the integer alone does not
		''' tell the two enums apart.
		''' </summary>
		<Description("No Units")>
		NoUnits = 1000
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

		''' <summary>
		''' Each blinking icon is its plain icon plus 15: DegreesCelsius 1001 becomes 1016 and
		''' Inches 1014 becomes 1029. NoUnits has no blinking form, so 1015 is unused.
		''' </summary>
		<Description("Blink Degrees Celsius")>
		BlinkDegreesCelsius = 1016

		<Description("Blink Degrees Fahrenheit")>
		BlinkDegreesFahrenheit

		<Description("Blink Delta Degrees Celsius")>
		BlinkDeltaDegreesCelsius

		<Description("Blink Delta Degrees Fahrenheit")>
		BlinkDeltaDegreesFahrenheit

		<Description("Blink Pascals")>
		BlinkPascals

		<Description("Blink Inches of Water")>
		BlinkInchesWater

		<Description("Blink Liters per Second")>
		BlinkLitersSecond

		<Description("Blink Cubic Feet per Minute")>
		BlinkCubicFeetMinute

		<Description("Blink Cubic Meters per Hour")>
		BlinkCubicMetersHour

		<Description("Blink Parts per Million")>
		BlinkPartsMillion

		<Description("Blink Percent")>
		BlinkPercent

		<Description("Blink Percent Relative Humidity")>
		BlinkPercentRelativeHumidity

		<Description("Blink Centimeters")>
		BlinkCentimeters

		<Description("Blink Inches")>
		BlinkInches

		''' <summary>
		''' Template icons of the Garden, Laundry, Cafeteria, AlarmValueClock, Schedule and
		''' LabelTemperature scenes; values guessed from 1030 on (no file settles them).
		''' </summary>
		<Description("Garden Hide")>
		Garden_hide = 1030
		''' <summary>
		''' Garden_show is 1031, and the order below sets every later value, so Baby1 is 1038 and
		''' Temperature is 1044.
		''' </summary>
		<Description("Garden Show")>
		Garden_show
		<Description("Garden Quick")>
		Garden_quick
		<Description("Garden Show Quick")>
		Garden_show_quick
		<Description("Laundry Pressure")>
		Laundry_pressure
		<Description("Laundry Washing")>
		Laundry_washing
		<Description("Cafeteria Food")>
		Cafeteria_food
		<Description("Cafeteria Timer")>
		Cafeteria_timer
		<Description("Baby 1")>
		Baby1
		<Description("Baby 2")>
		Baby2
		<Description("Number 1")>
		Number1
		<Description("Number 2")>
		Number2
		<Description("Calendar 1")>
		Calendar1
		<Description("Calendar 2")>
		Calendar2
		<Description("Temperature")>
		Temperature
		<Description("Unit Temperature")>
		UnitTemperature

	End Enum
End Namespace
