Imports System.ComponentModel

Namespace Configuration.Common
	''' <summary>
	''' Values are explicit and have gaps (3 and 7 to 13 are unused), so keep each number when
	''' adding or reordering members. Description holds the readable name, and the type attribute
	''' classes each function as Display or Edit.
	''' </summary>
	Public Enum SmartVueSceneFunction
		''' <summary>
		''' Only NormalDisplay and ShowHardwareInfo are classed as Display; every other function is
		''' Edit.
		''' </summary>
		<Description("Normal Display")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Display)>
		NormalDisplay = 0

		<Description("Edit Value")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		EditWithUpAndDown = 1

		<Description("Display and Edit Value")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		DisplayEditWithUpAndDown = 2

		<Description("Password Validation")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		PasswordValidation = 4

		<Description("Edit Internal Configuration")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		EditInternalConfiguration = 5

		<Description("Edit Date or Time")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		EditDateTime = 6

		''' <summary>
		''' The description text differs from the member name here, so look this one up by value
		''' rather than by text.
		''' </summary>
		<Description("Change Value")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		ChangeRegister = 14

		<Description("Show Hardware Information")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Display)>
		ShowHardwareInfo = 15

		<Description("Select String Enumeration")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectStringEnumeration = 16

		<Description("Select Value Enumeration")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectValueEnumeration = 17

		''' <summary>
		''' Members 18 to 27 each select one icon group and run consecutively.
		''' </summary>
		<Description("Unit Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectUnitIconGroup = 18

		<Description("Fan Speed Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectFanSpeedIconGroup = 19

		<Description("HVAC Mode Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectHvacModeIconGroup = 20

		<Description("Occupancy Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectOccupancyIconGroup = 21

		<Description("Eco Vue Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectEcoVueIconGroup = 22

		<Description("Alarm Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectAlarmIconGroup = 23

		<Description("Light Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectLightIconGroup = 24

		<Description("Blind Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectBlindIconGroup = 25

		<Description("Temperature Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectTemperatureIconGroup = 26

		<Description("Clock Icons")>
		<SmartVueSceneFunctionTypeAttribute(SmartVueSceneFunctionType.Edit)>
		SelectClockIconGroup = 27
		<Description("Write Register")>
		WriteRegister = 28
		<Description("Read Register")>
		ReadRegister = 29
		<Description("Clear Motion")>
		ClearMotion = 30
	    ' Bacnet configurator names
	    Alarm = 31
	    Blinds = 32
	    Clock = 33
	    CommandEnumerationArray = 34
	    CommandEnumerationRegister = 35
	    CommandIconFunctionArray1 = 36
	    CommandIconFunctionArray10 = 45
	    DateTimeEdition = 46
	    Display = 48
	    DisplayAndEditScene = 49
	    DisplayEditValue = 50
	    EcoVue = 52
	    Edit = 53
	    EditLocal = 54
	    EditRemote = 55
	    EditScene = 56
	    EditValue = 58
	    EnumerationValueSelection = 59
	    ExtendedDisplay = 60
	    FanHoneywell = 61
	    HardwareInfo = 63
	    HardwareInformation = 64
	    HtHoneywell = 65
	    HvacMode = 66
	    HvacModeHoneywell = 67
	    Light = 68
	    MainRolling = 70
	    Normal = 71
	    Occupancy = 72
	    Password = 73
	    PerformAction = 74
	    SelectGroupEnumeration = 76
	    StringEnumeration = 77
	    Temperature = 78
	    UseRotarySelector = 81
	    ValidateChildScene = 82
	End Enum
End Namespace
