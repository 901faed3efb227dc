' Two time formats: 24-hour is 0 and 12-hour with AM/PM is 1.
Imports System.ComponentModel

Namespace Configuration.Common
	Public Enum SmartVueTimeFormat
		<Description("24 h")>
		Time24h = 0
		<Description("12 h (AM/PM)")>
		Time12h = 1
	End Enum
End Namespace
