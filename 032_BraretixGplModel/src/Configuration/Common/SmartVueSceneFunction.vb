' Enumerates the scene functions of the SmartVue configuration and gives each one a display text
' through DescriptionAttribute. The members up to SelectClockIconGroup also carry a Display or
' Edit category through SmartVueSceneFunctionTypeAttribute. Values are explicit and sparse, so the
' stored integer identifies a member and the declaration order does not.
Imports System.ComponentModel

Namespace Configuration.Common
	''' <summary>
	''' Visual Basic accepts duplicate enum values without error, so a new member must avoid every
	''' explicit number already used; 3 and 7 to 13 are free.
	''' </summary>
	Public Enum SmartVueSceneFunction
		''' <summary>
		''' NormalDisplay and ShowHardwareInfo are the only members categorised as Display; every
		''' other categorised member is Edit.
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
		''' <summary>
		''' No member from WriteRegister on has a category, so looking up
		''' SmartVueSceneFunctionTypeAttribute on any of them finds nothing.
		''' </summary>
		<Description("Write Register")>
		WriteRegister = 28
		<Description("Read Register")>
		ReadRegister = 29
		<Description("Clear Motion")>
		ClearMotion = 30
		''' <summary>
		''' Text and TextScene also have no Description, so they give no display text through
		''' DescriptionAttribute.
		''' </summary>
		Text = 31
		TextScene = 32
		' ShortStack configurator names
		<Description("Perform Action")>
		PerformAction = 500
		<Description("Select Group Enumeration")>
		SelectGroupEnumeration = 501
	    ' Bacnet configurator names
	    Alarm = 33
	    ''' <summary>
	    ''' The Bacnet block is declared after 500 and 501 but carries on from TextScene = 32, with
	    ''' Alarm at 33 and Blinds at 34.
	    ''' </summary>
	    Blinds = 34
	    Clock = 35
	    CommandEnumerationArray = 36
	    CommandEnumerationRegister = 37
	    CommandIconFunctionArray1 = 38
	    ''' <summary>
	    ''' This member jumps from 38 to 47, which leaves 39 to 46 unused between the two
	    ''' CommandIconFunctionArray members.
	    ''' </summary>
	    CommandIconFunctionArray10 = 47
	    DateTimeEdition = 48
	    Display = 49
	    DisplayAndEditScene = 50
	    DisplayEditValue = 51
	    EcoVue = 52
	    Edit = 53
	    EditLocal = 54
	    EditRemote = 55
	    EditScene = 56
	    EditValue = 57
	    EnumerationValueSelection = 58
	    ExtendedDisplay = 59
	    FanHoneywell = 60
	    HardwareInfo = 61
	    HardwareInformation = 62
	    HtHoneywell = 63
	    HvacMode = 64
	    HvacModeHoneywell = 65
	    Light = 66
	    MainRolling = 67
	    Normal = 68
	    Occupancy = 69
	    Password = 70
	    StringEnumeration = 71
	    Temperature = 72
	    UseRotarySelector = 73
	    ValidateChildScene = 74
	End Enum
End Namespace
