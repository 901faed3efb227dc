' Tells alarm notifications (0) from events (1); [Event] escapes a keyword.
Namespace Configuration.IP
	Public Enum BacnetIPAlarmNotifyType
		Alarm = 0
		[Event] = 1
	End Enum
End Namespace
