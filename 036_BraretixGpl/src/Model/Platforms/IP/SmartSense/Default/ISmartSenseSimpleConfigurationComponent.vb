' Declares read-only Boolean flags that an implementing component exposes: whether certain
' settings are browsable, some default values, and whether fan speed supports on/off mode.
Namespace Model.Platforms.IP.SmartSense.Default
	Public Interface ISmartSenseSimpleConfigurationComponent
		ReadOnly Property ShowSummaryBrowsable As Boolean
		ReadOnly Property ShowSummaryDefaultValue As Boolean
		ReadOnly Property ShowLightDefaultValue As Boolean
		ReadOnly Property TemperatureSetpointSupportAutoModeBrowsable As Boolean
		ReadOnly Property ShowHvacModeBrowsable As Boolean
		ReadOnly Property ShowTechnicianMenuBrowsable As Boolean
		ReadOnly Property ShowSchedulesBrowsable As Boolean
		ReadOnly Property FanSpeedModeSupportOnOff As Boolean
	End Interface
End Namespace
