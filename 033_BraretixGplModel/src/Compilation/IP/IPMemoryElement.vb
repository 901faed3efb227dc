' Numbers the properties of a controller's objects. These include analog, binary and multi-state
' values, hardware, sensor and wireless inputs and outputs, loops, schedules, calendars, lights,
' sunblinds, Modbus points, notification classes, OpenADR and more. Members are grouped by object
' family, but each number is set explicitly and is unrelated to position. The values run from 0 to
' 306, so a member does not fit in one byte. Seven numbers appear under two names each: 48, 92,
' 93, 94, 280, 281 and 282, so a new member needs its number checked against the whole list.
Namespace Compilation.IP
    ''' <summary>
    ''' Memory Elements classification
    ''' </summary>
    Public Enum IPMemoryElement
        ''' <summary>
        ''' Offsets inside a family are not uniform. AnalogValue has Flag 1, Reliability 2 and
        ''' EventState 3, while HardwareInput has Override 13, Flag 14, EventState 15 and
        ''' Reliability 16. A property's number therefore cannot be derived as a family base plus a
        ''' fixed offset.
        ''' </summary>
        AnalogValue = 0
        AnalogValueFlag = 1
        AnalogValueReliability = 2
        AnalogValueEventstate = 3
        ''' <summary>
        ''' Priority overrides sit far from their family bases and outside declaration order: 85
        ''' analog value, 86 multi-state value, 87 binary value, 88 hardware output, 89 wireless
        ''' output and 91 internal actuator.
        ''' </summary>
        AnalogValuePriorityOverride = 85
        AnalogValueTriggerBroadcast = 171
        AnalogValueAlarmInhibit = 213
        BinaryValue = 4
        BinaryValueFlag = 5
        BinaryValueReliability = 6
        BinaryValueEventState = 7
        BinaryValuePriorityOverride = 87
        BinaryValueTriggerBroadcast = 172
        BinaryValueChangeOfStateCount = 177
        BinaryValueElapsedActiveTime = 178
        ''' <summary>
        ''' The counter pairs (change-of-state count, then elapsed active time) are 177/178 for
        ''' binary values, 179/180 for hardware outputs and 181/182 for hardware inputs. Their reset
        ''' members are 183/184, 187/188 and 185/186 respectively.
        ''' </summary>
        BinaryValueResetChangeOfStateCount = 183
        BinaryValueResetElapsedActiveTime = 184
        BinaryValueAlarmInhibit = 214
        MultiStateValue = 8
        MultiStateValueFlag = 9
        MultiStateValueReliability = 10
        MultiStateValueEventState = 11
        MultiStateValuePriorityOverride = 86
        MultiStateValueTriggerBroadcast = 173
        MultiStateValueAlarmInhibit = 215
        HardwareInput = 12
        HardwareInputOverride = 13
        HardwareInputFlag = 14
        HardwareInputEventState = 15
        HardwareInputReliability = 16
        HardwareInputUpdateReceived = 129
        HardwareInputValueTriggerBroadcast = 174
        HardwareInputChangeOfStateCount = 181
        HardwareInputElapsedActiveTime = 182
        HardwareInputResetChangeOfStateCount = 185
        HardwareInputResetElapsedActiveTime = 186
        HardwareInputAlarmInhibit = 206
        SensorInput = 17
        SensorInputFlag = 18
        SensorInputEventState = 19
        SensorInputReliability = 20
        SensorInputUpdateReceived = 130
        SensorInputAlarmInhibit = 211
        WirelessInput = 21
        WirelessInputFlag = 22
        WirelessInputEventState = 23
        WirelessInputReliability = 24
        WirelessInputUpdateReceived = 128
        HardwareOutput = 25
        HardwareOutputFlag = 26
        HardwareOutputEventState = 27
        HardwareOutputReliability = 28
        HardwareOutputOnFor = 58
        HardwareOutputTimeLeft = 59
        HardwareOutputValueTriggerBroadcast = 175
        HardwareOutputChangeOfStateCount = 179
        HardwareOutputElapsedActiveTime = 180
        HardwareOutputResetChangeOfStateCount = 187
        HardwareOutputResetElapsedActiveTime = 188
        HardwareOutputAlarmInhibit = 207
        HardwareOutputFloatingPosition = 73
        HardwareOutputFloatingOpenState = 74
        HardwareOutputFloatingCloseState = 75
        HardwareOutputPriorityOverride = 88
        WirelessOutput = 29
        WirelessOutputFlag = 30
        WirelessOutputEventState = 31
        WirelessOutputReliability = 32
        WirelessOutputPriorityOverride = 89
        CalendarCurrentState = 33
        CalendarNextState = 34
        CalendarTimeToNextState = 35
        CalendarFlag = 36
        CalendarEventState = 37
        CalendarReliability = 38
        ScheduleCurrentState = 39
        ScheduleNextState = 40
        ScheduleTimeToNextState = 41
        ScheduleFlag = 42
        ScheduleEventState = 43
        ScheduleReliability = 44
        NetworkValue = 45
        NetworkValueStatus = 92
        NetworkValueTrigger = 93
        NetworkValueUpdateReceived = 94
        Timer = 46
        InternalTimer = 47
        ''' <summary>
        ''' InternalVariable shares 48 with ControlNumericVariable at the end of the list. Either
        ''' name gives the same number, and turning 48 back into a name yields only one of them.
        ''' </summary>
        InternalVariable = 48
        LoopValue = 49
        LoopFlag = 50
        LoopEventState = 51
        LoopReliability = 52
        LoopProportionalBand = 53
        LoopIntegralTime = 54
        LoopDerivativeTime = 55
        LoopBias = 60
        LoopDeadBand = 61
        LoopRampTime = 62
        LoopSaturationTime = 63
        LoopAction = 64
        LoopSaturationHighLimitEnable = 65
        LoopSaturationLowLimitEnable = 66
        LoopEnable = 67
        LoopFeadback = 68
        LoopSaturationStatus = 69
        LoopManipulatedVariable = 70
        LoopControlledVariable = 71
        LoopSetpoint = 72
        LoopValueTriggerBroadcast = 176
        TimerEnable = 56
        TimerReset = 57
        SmartVueRegister = 83
        SmartVueCondition = 84
        SmartVueRegisterUpdate = 108
        DiffPressureZeroCalib = 76
        DiffPressureValue = 77
        DiffPressureAlarmInhibit = 217
        InternalActuatorDamperPosition = 78
        InternalActuatorGetOpen = 79
        InternalActuatorGetClose = 80
        InternalActuatorSpeed = 81
        InternalActuatorDirection = 82
        InternalActuatorDamperFeedback = 90
        InternalActuatorPriorityOverride = 91
        InternalActuatorCommandAlarmInhibit = 219
        InternalActuatorPositionAlarmInhibit = 218
        ''' <summary>
        ''' The numbers 92, 93 and 94 here are also NetworkValueStatus, NetworkValueTrigger and
        ''' NetworkValueUpdateReceived. In a Select Case over this enum, the first of two such Case
        ''' branches takes the value and the other is never reached.
        ''' </summary>
        ExternalState = 92
        ExternalForceExecute = 93
        ExternalUpdateReceived = 94
        AnalogValueUpdateReceived = 95
        BinaryUpdateReceived = 96
        MultistateUpdateReceived = 97
        OutputUpdateReceived = 98

        ''' <summary>
        ''' The ForceCov members take 99 to 107, one per family. Each family's numbers are therefore
        ''' split between its own block and this one.
        ''' </summary>
        HardwareInputForceCov = 99
        WirelessInputForceCov = 100
        SensorInputForceCov = 101
        HardwareOutputForceCov = 102
        WirelessOutputForceCov = 103
        AnalogValueForceCov = 104
        BinaryValueForceCov = 105
        MultistateValueForceCov = 106
        LoopForceCov = 107

        VavDamperInitalize = 109
        HardwareOutputOverrideValue = 110
        HardwareOutputOverrideSwitch = 111
        HardwareOutputEffectiveValue = 112
        HardwareInputAlarmValue = 113
        WirelessInputAlarmValue = 114
        SmartVueInputAlarmValue = 115
        BinaryValueAlarmValue = 116
        AnalogValueAlarmSetpoint = 117
        HardwareOutputAlarmValue = 118

        LightOutputCommand = 131
        LightOutputFeedback = 132
        LightOutputRuntime = 133
        LightOutputDimmingEnable = 134
        LightOutputFunction = 135
        LightOutputFlag = 136
        LightOutputReliability = 137
        LightOutputEventState = 138
        LightOutputPriorityOverride = 139
        LightOutputForceExecute = 140

        ''' <summary>
        ''' LightOutputDaliReliability, LightOutputDaliFlag and LightOutputRGBWColor (280, 281, 282)
        ''' share their numbers with AlarmHighLimitToPiFactor, AlarmLowLimitToPiFactor and
        ''' AlarmDeadbandToPiFactor. Code that switches on the value cannot separate the two sets.
        ''' </summary>
        LightOutputDaliReliability = 280
        LightOutputDaliFlag = 281

        LightOutputTriggerBroadcast = 193
        LightOutputAlarmInhibit = 209

        LightOutputRGBWColor = 282

        SunblindOutputFunction = 141
        SunblindOutputRotation = 142
        SunblindOutputTranslation = 143
        SunblindOutputRotationFeedback = 144
        SunblindOutputTranslationFeedback = 145
        SunblindOutputRuntime = 146
        SunblindOutputFlag = 147
        SunblindOutputReliability = 148
        SunblindOutputEventState = 149
        SunblindOutputPriorityOverride = 150
        SunblindOutputForceExecute = 151
        SunblindOutputTriggerBroadcast = 194
        SunblindOutputAlarmInhibit = 216
        SunblindOutputSmiReliability = 296
        SunblindOutputSmiFlag = 297
        SmartButtonInput = 152
        SmartButtonOutput = 153
        SmartButtonFlag = 154
        SmartButtonEventState = 155
        SmartButtonReliability = 156
        SmartButtonUpdate = 157
        MultiSensorInput = 158
        MultiSensorOutput = 159
        MultiSensorFlag = 160
        MultiSensorEventState = 161
        MultiSensorReliability = 162
        MultiSensorUpdate = 163
        MultiSensorAlarmInhibit = 210
        LcdScreenReliability = 164
        LightSunblindInput = 165
        LightSunblindInputFlag = 166
        LightSunblindInputEventState = 167
        LightSunblindInputReliability = 168
        LightSunblindInputUpdateReceived = 169
        LightSunblindInputTriggerBroadcast = 195
        LightSunblindInputAlarmInhibit = 208
        TrendLogTrigger = 170

        ModbusValue = 189
        ModbusError = 190
        ModbusUpdateReceived = 191
        ModbusPointTrigger = 192

        GenericExtensionInput = 196
        GenericExtensionOutput = 197

        NotificationClassNormalUnackCount = 220
        NotificationClassFaultAckCount = 221
        NotificationClassFaultUnackCount = 222
        NotificationClassOffNormalAckCount = 223
        NotificationClassOffNormalUnackCount = 224
        NotificationClassHasUnackFault = 225
        NotificationClassHasUnackOffNormal = 226

        RemoteObjectPriorityOverride = 258
        RemoteObjectReliability = 259

        ''' <summary>
        ''' The OpenADR block runs 252 to 257, but OpenADRUpdateReceived is 279, so a range check
        ''' over 252 to 257 misses it.
        ''' </summary>
        OpenADRValue = 252
        OpenADREventState = 253
        OpenADRFlag = 254
        OpenADRReliability = 255
        OpenADRTriggerBroadcast = 256
        OpenADREventAlgorithmInhibit = 257
        OpenADRUpdateReceived = 279

        ''' <summary>
        ''' The names the IP2 compiler writes its elements under. On an IP2 controller 280 to 288 hold the
        ''' alarm limits of the hardware inputs, hardware outputs and analog values, 305 and 306 the LED
        ''' lights, 48 the control numeric variables (the numbers of IP2MemoryElement).
        ''' </summary>
        AlarmHighLimitToPiFactor = 280
        AlarmLowLimitToPiFactor = 281
        AlarmDeadbandToPiFactor = 282
        AlarmHighLimitToFanSpeedDigit = 283
        AlarmLowLimitToFanSpeedDigit = 284
        AlarmDeadbandToFanSpeedDigit = 285
        AlarmHighLimitToFloat1 = 286
        AlarmLowLimitToFloat1 = 287
        AlarmDeadbandToFloat1 = 288
        LedLightsIndexToScene = 305
        LedLightsIndexToBrightness = 306
        ControlNumericVariable = 48
    End Enum
End Namespace
