' Lists the selectable temperature icons with their display texts, numbered from 1000, which is
' the same range as SmartVueUnitIcon.
Imports System.ComponentModel

Namespace Configuration.Common
	<SmartVueSelectableIcon(SmartVueIconCategories.TemperatureIcons)>
	<Description("Temperature")>
	Public Enum SmartVueTemperatureIcon

		<Description("(Hide)")>
		[Hidden] = 1000

		<Description("Space Temperature")>
		SpaceTemperature = 1001

		<Description("Space SetPoint")>
		SpaceSetPoint = 1002

		<Description("Outdoor Temperature")>
		OutdoorTemperature = 1003

		<Description("Temperature")>
		Temperature = 1004

		<Description("Temperature Setpoint")>
		TemperatureSetpoint = 1005

		<Description("Setpoint")>
		Setpoint = 1006

		''' <summary>
		''' Each Blink member is its plain member plus 8: SpaceTemperature 1001 gives
		''' BlinkSpaceTemperature 1009. Hidden has no Blink form, and 1007 and 1008 are unused.
		''' </summary>
		<Description("Blink Space Temperature")>
		BlinkSpaceTemperature = 1009

		<Description("Blink Space SetPoint")>
		BlinkSpaceSetPoint = 1010

		<Description("Blink Outdoor Temperature")>
		BlinkOutdoorTemperature = 1011

		<Description("Blink Temperature")>
		BlinkTemperature = 1012

		<Description("Blink Temperature Setpoint")>
		BlinkTemperatureSetpoint = 1013

		<Description("Blink Setpoint")>
		BlinkSetpoint = 1014

	End Enum
End Namespace
