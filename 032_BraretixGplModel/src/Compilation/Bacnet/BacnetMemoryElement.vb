Namespace Compilation.Bacnet

	''' <summary>
	'''   Represents memory elements of the BacNet devices.
	''' </summary>
	Public Enum BacnetMemoryElement

#Region "Objects"

		''' <summary>
		''' Analog Value object
		''' </summary>
		AnalogValue = 0
		''' <summary>
		''' Analog Value Status Flag
		''' </summary>
		AnalogValueFlag = 1
		''' <summary>
		''' Analog Value Reliability
		''' </summary>
		AnalogValueReliability = 2
		''' <summary>
		''' Analog Value Event State
		''' </summary>
		AnalogValueEventstate = 3
		''' <summary>
		''' Analog Value Priority Override Value
		''' </summary>
		AnalogValuePriorityOverride = 85

		''' <summary>
		''' Binary Value object
		''' </summary>
		BinaryValue = 4
		''' <summary>
		''' Binary Value Status Flag
		''' </summary>
		BinaryValueFlag = 5
		''' <summary>
		''' Binary Value Reliability
		''' </summary>
		BinaryValueReliability = 6
		''' <summary>
		''' Binary Value Event State
		''' </summary>
		BinaryValueEventState = 7
		''' <summary>
		''' Binary Value Priority Override Value
		''' </summary>
		BinaryValuePriorityOverride = 87

		''' <summary>
		''' Multi-state Value object
		''' </summary>
		MultiStateValue = 8
		''' <summary>
		''' Multi-state Value Status Flag
		''' </summary>
		MultiStateValueFlag = 9
		''' <summary>
		''' Multi-state Value Reliability
		''' </summary>
		MultiStateValueReliability = 10
		''' <summary>
		''' Multi-state Value Event State
		''' </summary>
		MultiStateValueEventState = 11
		''' <summary>
		''' Multi-state Value Priority Override Value
		''' </summary>
		MultiStateValuePriorityOverride = 86

		''' <summary>
		''' Hardware Input object
		''' </summary>
		HardwareInput = 12
		''' <summary>
		''' Hardware Input Override Value
		''' </summary>
		HardwareInputOverride = 13
		''' <summary>
		''' Hardware Input Status Flag
		''' </summary>
		HardwareInputFlag = 14
		''' <summary>
		''' Hardware Input Event State
		''' </summary>
		HardwareInputEventState = 15
		''' <summary>
		''' Hardware Input Reliability
		''' </summary>
		HardwareInputReliability = 16
		''' <summary>
		''' Hardware Input Update Received Flag
		''' </summary>
		HardwareInputUpdateReceived = 129

		''' <summary>
		''' Sensor Input object
		''' </summary>
		SensorInput = 17
		''' <summary>
		''' Sensor Input Status Flag
		''' </summary>
		SensorInputFlag = 18
		''' <summary>
		''' Sensor Input Event State
		''' </summary>
		SensorInputEventState = 19
		''' <summary>
		''' Sensor Input Reliability
		''' </summary>
		SensorInputReliability = 20
		''' <summary>
		''' Sensor Input Update Received Flag
		''' </summary>
		SensorInputUpdateReceived = 130

		''' <summary>
		''' Wireless Input object
		''' </summary>
		WirelessInput = 21
		''' <summary>
		''' Wireless Input Status Flag
		''' </summary>
		WirelessInputFlag = 22
		''' <summary>
		''' Wireless Input Event State
		''' </summary>
		WirelessInputEventState = 23
		''' <summary>
		''' Wireless Input Reliability
		''' </summary>
		WirelessInputReliability = 24
		''' <summary>
		''' Wireless Input Update Received Flag
		''' </summary>
		WirelessInputUpdateReceived = 128

		''' <summary>
		''' Wireless Input Strength Indicator (RSSI)
		''' </summary>
		WirelessInputRSSI = 170

		''' <summary>
		''' Hardware Output object
		''' </summary>
		HardwareOutput = 25
		''' <summary>
		''' Hardware Output Status Flag
		''' </summary>
		HardwareOutputFlag = 26
		''' <summary>
		''' Hardware Output Event State
		''' </summary>
		HardwareOutputEventState = 27
		''' <summary>
		''' Hardware Output Reliability
		''' </summary>
		HardwareOutputReliability = 28
		''' <summary>
		''' Hardware Output "On For" Value
		''' </summary>
		HardwareOutputOnFor = 58
		''' <summary>
		''' Hardware Output "Time Left" Value
		''' </summary>
		HardwareOutputTimeLeft = 59
		''' <summary>
		''' Hardware Output Floating Point Position
		''' </summary>
		HardwareOutputFloatingPosition = 73
		''' <summary>
		''' Hardware Output Floating Point Open State
		''' </summary>
		HardwareOutputFloatingOpenState = 74
		''' <summary>
		''' Hardware Output Floating Point Close State
		''' </summary>
		HardwareOutputFloatingCloseState = 75
		''' <summary>
		''' Hardware Output Priority Override Value
		''' </summary>
		HardwareOutputPriorityOverride = 88

		''' <summary>
		''' Wireless Output object
		''' </summary>
		WirelessOutput = 29
		''' <summary>
		''' Wireless Output Status Flag
		''' </summary>
		WirelessOutputFlag = 30
		''' <summary>
		''' Wireless Output Event State
		''' </summary>
		WirelessOutputEventState = 31
		''' <summary>
		''' Wireless Output Reliability
		''' </summary>
		WirelessOutputReliability = 32
		''' <summary>
		''' Wireless Output Priority Override Value
		''' </summary>
		WirelessOutputPriorityOverride = 89

		''' <summary>
		''' Calendar object
		''' </summary>
		CalendarCurrentState = 33
		''' <summary>
		''' Calendar "Next State" Value
		''' </summary>
		CalendarNextState = 34
		''' <summary>
		''' Calendar "Time To Next State" Value
		''' </summary>
		CalendarTimeToNextState = 35
		''' <summary>
		''' Calendar Status Flag
		''' </summary>
		CalendarFlag = 36
		''' <summary>
		''' Calendar Event Strate
		''' </summary>
		CalendarEventState = 37
		''' <summary>
		''' Calendar Reliability
		''' </summary>
		CalendarReliability = 38

		''' <summary>
		''' Schedule object
		''' </summary>
		ScheduleCurrentState = 39
		''' <summary>
		''' Schedule "Next State" Value
		''' </summary>
		ScheduleNextState = 40
		''' <summary>
		''' Schedule "Time To Next State" Value
		''' </summary>
		ScheduleTimeToNextState = 41
		''' <summary>
		''' Schedule Status Flag
		''' </summary>
		ScheduleFlag = 42
		''' <summary>
		''' Schedule Event State
		''' </summary>
		ScheduleEventState = 43
		''' <summary>
		''' Schedule Reliability
		''' </summary>
		ScheduleReliability = 44

		''' <summary>
		''' External ObjectPoint object
		''' </summary>
		ExternalValue = 45
		''' <summary>
		''' External ObjectPoint Value Status
		''' </summary>
		ExternalPointStatus = 92
		''' <summary>
		''' External ObjectPoint Value Trigger
		''' </summary>
		ExternalPointTrigger = 93
		''' <summary>
		''' External ObjectPoint Update Received Flag
		''' </summary>
		ExternalPointUpdateReceived = 94

		''' <summary>
		''' Timer object
		''' </summary>
		Timer = 46
		''' <summary>
		''' Internal Timer
		''' </summary>
		InternalTimer = 47
		''' <summary>
		''' Internal Variable
		''' </summary>
		InternalVariable = 48
		''' <summary>
		''' Loop value
		''' </summary>
		LoopValue = 49
		''' <summary>
		''' Loop Status Flag
		''' </summary>
		LoopFlag = 50
		''' <summary>
		''' Loop Event State
		''' </summary>
		LoopEventState = 51
		''' <summary>
		''' Loop Reliability
		''' </summary>
		LoopReliability = 52
		''' <summary>
		''' Loop Proportional Value
		''' </summary>
		LoopProportionalBand = 53
		''' <summary>
		''' Loop Integral Time Value
		''' </summary>
		LoopIntegralTime = 54
		''' <summary>
		''' Loop Derivative Time Value
		''' </summary>
		LoopDerivativeTime = 55
		''' <summary>
		''' Loop Bias Value
		''' </summary>
		LoopBias = 60
		''' <summary>
		''' Loop Dead Band Value
		''' </summary>
		LoopDeadBand = 61
		''' <summary>
		''' Loop Ramp Time
		''' </summary>
		LoopRampTime = 62
		''' <summary>
		''' Loop Saturation Time
		''' </summary>
		LoopSaturationTime = 63
		''' <summary>
		''' Loop Controller Action Value
		''' </summary>
		LoopAction = 64
		''' <summary>
		''' Loop Controller Saturation High Limit Enable Value
		''' </summary>
		LoopSaturationHighLimitEnable = 65
		''' <summary>
		''' Loop Controller Saturation Low Limit Enable Value
		''' </summary>
		LoopSaturationLowLimitEnable = 66
		''' <summary>
		''' Loop Controller Enable Value
		''' </summary>
		LoopEnable = 67
		''' <summary>
		''' Loop Controller Feedback Value
		''' </summary>
		LoopFeadback = 68
		''' <summary>
		''' Loop Controller Saturation Status Flag
		''' </summary>
		LoopSaturationStatus = 69
		''' <summary>
		''' Loop Controller MV Value
		''' </summary>
		LoopManipulatedVariable = 70
		''' <summary>
		''' Loop Controller CV Value
		''' </summary>
		LoopControlledVariable = 71
		''' <summary>
		''' Loop Controller Setpoint Value
		''' </summary>
		LoopSetpoint = 72

		''' <summary>
		''' Internal Timer Enable
		''' </summary>
		TimerEnable = 56
		''' <summary>
		''' Internal Timer Reset
		''' </summary>
		TimerReset = 57

		''' <summary>
		''' SmartVue Register
		''' </summary>
		SmartVueRegister = 83
		''' <summary>
		''' SmartVue Condition Value
		''' </summary>
		SmartVueCondition = 84
		''' <summary>
		''' SmartVue Register Update Received Flag
		''' </summary>
		SmartVueRegisterUpdate = 108
		''' <summary>
		''' Differential Pressure Zero Calibration Flag
		''' </summary>
		DiffPressureZeroCalib = 76
		''' <summary>
		''' Differential Pressure Value
		''' </summary>
		DiffPressureValue = 77

		''' <summary>
		''' Internal Actuator Damper Position Value
		''' </summary>
		InternalActuatorDamperPosition = 78

		''' <summary>
		''' Internal Actuator Get Open Flag
		''' </summary>
		InternalActuatorGetOpen = 79

		''' <summary>
		''' Internal Actuator Get Close Flag
		''' </summary>
		InternalActuatorGetClose = 80

		''' <summary>
		''' Internal Actuator Speed Value
		''' </summary>
		InternalActuatorSpeed = 81

		''' <summary>
		''' Internal Actuator Direction Value
		''' </summary>
		InternalActuatorDirection = 82

		''' <summary>
		''' Internal Actuator Damper Feedback Value
		''' </summary>
		InternalActuatorDamperFeedback = 90

		''' <summary>
		''' Internal Actuator Priority Override Value
		''' </summary>
		InternalActuatorPriorityOverride = 91

		''' <summary>
		''' External State Value.
		''' </summary>
		ExternalState = 92

		''' <summary>
		''' External Point Force Execute Value
		''' </summary>
		ExternalForceExecute = 93

		''' <summary>
		''' External Point Update Received Flag
		''' </summary>
		ExternalUpdateReceived = 94

		''' <summary>
		''' Analog Value, Loop and Internal Timer Update Received flag
		''' </summary>
		AnalogUpdateReceived = 95

		''' <summary>
		''' Binary Value, Calendar and Schedule Update Received flag
		''' </summary>
		BinaryUpdateReceived = 96

		''' <summary>
		''' Multi-State Value Update Received flag
		''' </summary>
		MultistateUpdateReceived = 97

		''' <summary>
		''' Hardware and Wireless Output & Timer Update Received flag
		''' </summary>
		OutputUpdateReceived = 98

		''' <summary>
		''' Hardware Input Force COV Flag
		''' </summary>
		HardwareInputForceCov = 99

		''' <summary>
		''' Wireless Input Force COV Flag
		''' </summary>
		WirelessInputForceCov = 100

		''' <summary>
		''' Sensor Input Force COV Flag
		''' </summary>
		SensorInputForceCov = 101

		''' <summary>
		''' Hardware and Wireless Output Force COV Flag
		''' </summary>
		HardwareOutputForceCov = 102
		''' <summary>
		''' Wireless Output Force COV Flag. Each value is the element code itself, and groups
		''' interleave: AnalogValuePriorityOverride (85) sits with codes 0 to 3, and the update
		''' flags 128 to 130 sit with 12 to 24. So a member's position says nothing about its code,
		''' and existing values must stay as they are.
		''' </summary>
		WirelessOutputForceCov = 103

		''' <summary>
		''' Analog Force COV Flag
		''' </summary>
		AnalogValueForceCov = 104

		''' <summary>
		''' Binary Force COV Flag
		''' </summary>
		BinaryValueForceCov = 105

		''' <summary>
		''' Multi-state Force COV Flag
		''' </summary>
		MultistateValueForceCov = 106

		''' <summary>
		''' Loop Value Force COV Flag
		''' </summary>
		LoopForceCov = 107

		''' <summary>
		''' Vav Damper Initalize Flag
		''' </summary>
		VavDamperInitalize = 109

		''' <summary>
		''' Hardware Output Override value
		''' </summary>
		HardwareOutputOverrideValue = 110

		''' <summary>
		''' Hardware Output Override switch
		''' </summary>
		HardwareOutputOverrideSwitch = 111

		''' <summary>
		''' Hardware Output Effective Value
		''' </summary>
		HardwareOutputEffectiveValue = 112


#End Region

#Region "Global Alarm Values"
		''' <summary>
		''' Hardware Input Alarm Value
		''' </summary>
		HardwareInputAlarmValue = 113

		''' <summary>
		''' WirelessInput Alarm Value
		''' </summary>
		WirelessInputAlarmValue = 114

		''' <summary>
		''' SmartVue Input Alarm Value
		''' </summary>
		SmartVueInputAlarmValue = 115

		''' <summary>
		''' Binary Value Alarm Value
		''' </summary>
		BinaryValueAlarmValue = 116

		''' <summary>
		''' Analog Value Alarm Setpoint
		''' </summary>
		AnalogValueAlarmSetpoint = 117

		''' <summary>
		''' HardwareOutput Alarm Value
		''' </summary>
		HardwareOutputAlarmValue = 118
#End Region

#Region "MicoPlus Application Elements"

		''' <summary>
		''' Light Command.
		''' </summary>
		LightOutputCommand = 131

		''' <summary>
		''' Light Feedback.
		''' </summary>
		LightOutputFeedback = 132

		''' <summary>
		''' LightRunTime Value.
		''' </summary>
		LightOutputRuntime = 133

		''' <summary>
		''' Light Ballast Dimming enable value.
		''' </summary>
		LightOutputDimmingEnable = 134

		''' <summary>
		''' Light Ballast Type Value.
		''' </summary>
		LightOutputFunction = 135

		''' <summary>
		''' Light Status Flag.
		''' </summary>
		LightOutputFlag = 136

		''' <summary>
		''' Light Reliability Value.
		''' </summary>
		LightOutputReliability = 137

		''' <summary>
		''' Light Event State Value
		''' </summary>
		LightOutputEventState = 138

		''' <summary>
		''' Ligt Priority Override value
		''' </summary>
		LightOutputPriorityOverride = 139

		''' <summary>
		''' Light Force Execute Value
		''' </summary>
		LightOutputForceExecute = 140

		''' <summary>
		''' Light Dali Ballast Reliability Value
		''' </summary>
		LightOutputDaliReliability = 171

		''' <summary>
		''' Light Dali Ballast Status Flag
		''' </summary>
		LightOutputDaliFlag = 172

		''' <summary>
		''' Sunblind Function Value.
		''' </summary>
		SunblindOutputFunction = 141

		''' <summary>
		''' Sunblind Rotation Value.
		''' </summary>
		SunblindOutputRotation = 142

		''' <summary>
		''' Sunblind Translation Value.
		''' </summary>
		SunblindOutputTranslation = 143

		''' <summary>
		''' Sunblind Rotation Feedback Value.
		''' </summary>
		SunblindOutputRotationFeedback = 144

		''' <summary>
		''' Sunblind Translation Feedback.
		''' </summary>
		SunblindOutputTranslationFeedback = 145

		''' <summary>
		''' Sunblind Runtime Value
		''' </summary>
		SunblindOutputRuntime = 146

		''' <summary>
		''' Sunblind Status Flag.
		''' </summary>
		SunblindOutputFlag = 147

		''' <summary>
		''' Sunblind Reliability Value.
		''' </summary>
		SunblindOutputReliability = 148

		''' <summary>
		''' Sunblind Event State Value
		''' </summary>
		SunblindOutputEventState = 149

		''' <summary>
		''' Sunblind Priority Override value
		''' </summary>
		SunblindOutputPriorityOverride = 150

		''' <summary>
		''' Sunblind Force Execute Value
		''' </summary>
		SunblindOutputForceExecute = 151

		''' <summary>
		''' Smart Button Input Value.
		''' </summary>
		SmartButtonInput = 152

		''' <summary>
		''' Smart Button Output Value.
		''' </summary>
		SmartButtonOutput = 153

		''' <summary>
		''' Smart Button Flag Value.
		''' </summary>
		SmartButtonFlag = 154

		''' <summary>
		''' Smart Button Event State Value.
		''' </summary>
		SmartButtonEventState = 155

		''' <summary>
		''' Smart Button Reliability Value.
		''' </summary>
		SmartButtonReliability = 156

		''' <summary>
		''' Smart Button Update Value.
		''' </summary>
		SmartButtonUpdate = 157

		''' <summary>
		''' Multi Sensor Input Value.
		''' </summary>
		MultiSensorInput = 158

		''' <summary>
		''' Multi Sensor Output Value.
		''' </summary>
		MultiSensorOutput = 159

		''' <summary>
		''' Multi Sensor Flag Value.
		''' </summary>
		MultiSensorFlag = 160

		''' <summary>
		''' Multi Sensor Event State Value.
		''' </summary>
		MultiSensorEventState = 161

		''' <summary>
		''' Multi Sensor Reliability Value.
		''' </summary>
		MultiSensorReliability = 162

		''' <summary>
		''' Multi Sensor Update Value.
		''' </summary>
		MultiSensorUpdate = 163

		''' <summary>
		''' Lcd Screen Reliability.
		''' </summary>
		LcdScreenReliability = 164

		''' <summary>
		''' Light Shutter Input value
		''' </summary>
		LightSunblindInput = 165

		''' <summary>
		''' Light Shutter Input Flag
		''' </summary>
		LightSunblindInputFlag = 166

		''' <summary>
		''' Light Shutter Input Event state
		''' </summary>
		LightSunblindInputEventState = 167

		''' <summary>
		''' Light Shutter Input Reliability
		''' </summary>
		LightSunblindInputReliability = 168

		''' <summary>
		''' Light Shutter Input Update received
		''' </summary>
		LightSunblindInputUpdateReceived = 169

		''' <summary>
		''' Generic Extension Input Value
		''' </summary>
		GenericExtensionInput = 173

		''' <summary>
		''' Generic Extension Output Value
		''' </summary>
		GenericExtensionOutput = 174

		''' <summary>
		''' Generic Extension Bit Input
		''' </summary>
		GenericExtensionBitInput = 175

		''' <summary>
		''' Generic Extension Bit Output
		''' </summary>
		GenericExtensionBitOutput = 176

#End Region

#Region "Names used by the value and loop compilation"

		AnalogValuePresentValue = AnalogValue
		AnalogValueStatusFlags = AnalogValueFlag
		AnalogValuePriority = AnalogValuePriorityOverride
		''' <summary>
		''' Analog Value Update Received Flag
		''' </summary>
		AnalogValueUpdate = 119
		BinaryValuePresentValue = BinaryValue
		BinaryValueStatusFlags = BinaryValueFlag
		BinaryValuePriority = BinaryValuePriorityOverride
		''' <summary>
		''' Binary Value Update Received Flag
		''' </summary>
		BinaryValueUpdate = 120
		AlarmSetpoint = AnalogValueAlarmSetpoint
		AlarmValue = BinaryValueAlarmValue
		LoopStatusFlags = LoopFlag

#End Region
	End Enum
End Namespace
