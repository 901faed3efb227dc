Namespace Configuration.Common
	''' <summary>
	''' Implicit values from 0 in declaration order, so append new types at the end to keep existing
	''' numbers.
	''' </summary>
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
	    ' Bacnet configurator names
	    AddressDeviceSelect
	    AdjustBacklight
	    AdvancedCondition
	    AdvancedScene
	    Brightness
	    CalibrateRelativeHumidity
	    CheckProxyKey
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
	    Menu_P
	    MotionSensitivity
	    PassiveActive
	    PassiveCO2
	    PassiveInfo
	    Program
	    [ReadOnly]
	    Screen
	    ScrollNoSelect
	    Scrollable
	    SmartVueVerifiesProgramPassword
	    StDate
	    StRh
	    StText
	    UpLevel
	    UpOneLevel
	    ValidationPassword
	End Enum
End Namespace
