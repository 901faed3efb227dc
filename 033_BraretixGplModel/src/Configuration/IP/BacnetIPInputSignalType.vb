' Lists input signal types with display Descriptions and MemberOrder numbers.
' Current0To20MilliampsInternal, value 4, has MemberOrder 40, below the 50 of Voltage0To5Volts,
' value 3.
Imports System.ComponentModel
Imports Braretix.Shared.Tools

Namespace Configuration.IP
	''' <summary>
	''' Classification of input signal type
	''' </summary>
	Public Enum BacnetIPInputSignalType
		<Description("Resistance"), MemberOrder(10)> Resistance = 0
		<Description("0 - 10 V"), MemberOrder(20)> Voltage0To10Volts = 1
		<Description("0 - 20 mA"), MemberOrder(30)> Current0To20Milliamps = 2
		<Description("0 - 5 V"), MemberOrder(50)> Voltage0To5Volts = 3
		<Description("0 - 20 mA (Internal)"), MemberOrder(40)> Current0To20MilliampsInternal = 4    ' Internal Signal Type
	End Enum
End Namespace
