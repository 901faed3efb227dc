Namespace Compilation.Bacnet

	''' <summary>
	''' This enumeration allows to get the value of the RTC.
	''' </summary>
	''' <remarks>The value of the members represents the list component index used for the GETRTC/RTC instructions.</remarks>
	Public Enum BacnetRealTimeClockComponent

		''' <summary>
		''' Real Time Clock Year (1900 + value).
		''' </summary>
		Year = 0

		''' <summary>
		''' Real Time Clock Month (1-12).
		''' </summary>
		Month = 2

		''' <summary>
		''' Real Time Clock Day (1-31).
		''' </summary>
		Day = 3

		''' <summary>
		''' Real Time Clock Hour (0-23).
		''' </summary>
		Hour = 4

		''' <summary>
		''' Real Time Clock Minute (0-59).
		''' </summary>
		Minute = 5

		''' <summary>
		''' Real Time Clock Second (0-59).
		''' </summary>
		Second = 6

		''' <summary>
		''' Real Time Clock Day of Week (0-6).
		''' </summary>
		''' <remarks>Day of the week (Sunday –0- through Saturday –6–).</remarks>
		DayOfWeek = 7

	End Enum

End Namespace
