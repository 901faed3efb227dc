' Lists how an input signal is interpreted, each member with a display Description and a
' MemberOrder number. The MemberOrder sequence differs from the value order: Disconnected 0,
' Digital 100, Linear 200, CurrentLoop 250, Pulse 400.
Imports System.ComponentModel
Imports Braretix.Shared.Tools

Namespace Configuration.IP
	''' <summary>
	''' Classification of input signal interpretation
	''' </summary>
	Public Enum BacnetIPInputSignalInterpretation
		<Description("Disconnected"), MemberOrder(0)> Disconnected = 0
		<Description("Linear"), MemberOrder(200)> Linear = 1
		''' <summary>
		''' TransTable is described as Custom, so its display text and member name differ; code
		''' matching on the name must use TransTable.
		''' </summary>
		<Description("Custom"), MemberOrder(700)> TransTable = 2
		<Description("Digital"), MemberOrder(100)> Digital = 3
		<Description("MultiLevel"), MemberOrder(300)> MultiLevel = 4
		<Description("RTD & Thermistors"), MemberOrder(500)> Thermistor = 5
		<Description("Setpoint Offset"), MemberOrder(600)> SetpointOffset = 6
		<Description("Pulse"), MemberOrder(400)> Pulse = 7
		<Description("Short Timer"), MemberOrder(410)> ShortTimer = 8
		<Description("Long Timer"), MemberOrder(420)> LongTimer = 9
		<Description("Current Loop"), MemberOrder(250)> CurrentLoop = 10
	End Enum
End Namespace
