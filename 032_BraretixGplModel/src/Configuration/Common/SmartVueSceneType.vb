' Lists the SmartVue scene types, mostly by implicit numbering: NormalScene is 0 and each
' following member adds one, so the first run ends with LabelTemperature at 27.
Namespace Configuration.Common
	Public Enum SmartVueSceneType
		NormalScene
		[SubMenu]
		EditMacAddress
		DisplaySpaceTemperature
		DisplayRelativeHumidity
		DisplayHardwareInfo
		PasswordValidation
		EditSubnetId
		AdjustContrast
		EditBaudRate
		CalibrateSpaceTemp
		ExitScene
        EditDateTime
		CalibrateHumidity
		WirelessCommissioning
		ReadOnlySubMenu
		DisplayCO2
		CalibrateCO2
		AdjustMotionSensitivity
		Welcome
		Discharge
		Purge
		' Appended for the SmartVue icon selection; values guessed (no file settles them).
		Garden
		Laundry
		Cafeteria
		AlarmValueClock
		Schedule
		LabelTemperature
		' ShortStack configurator names
		AdjustBacklight = 500
		AdvancedCondition = 501
		AdvancedScene = 502
		CheckProxyKey = 503
		ScrollNoSelect = 504
		Scrollable = 505
		SmartVueVerifiesProgramPassword = 506
		UpOneLevel = 507
		Menu_P = 508
	    ' Bacnet configurator names
	    AddressDeviceSelect
	    Brightness
	    CalibrateRelativeHumidity
	    Co2
	    CurrentCO2
	    CurrentHumidity
	    CurrentSpaceTemp
	    DisplaySpaceCO2
	    DisplaySpaceRH
	    DisplaySpaceTemp
	    Enumeration
	    EnumerationBacnet
	    [Exit]
	    Group
	    HardwareInfo
	    InfoOnly
	    InternalAdjustContrast
	    InternalAdjustMotionSensitivity
	    InternalEditSubnetId
	    Menu
	    MotionSensitivity
	    PassiveActive
	    PassiveCO2
	    PassiveInfo
	    Program
	    [ReadOnly]
	    Screen
	    StDate
	    StRh
	    StText
	    UpLevel
	    ValidationPassword
	End Enum
End Namespace
