' Numbers every controller memory element that short-stack code can address. The values run from
' &H0 to &HB0, so each fits in one byte. Members are grouped by object kind, and most groups have
' value, flag, reliability and event state entries. Codes do not follow declaration order:
' UpdateReceived, ForceCov, RSSI and DALI entries sit in their groups but take distant codes.
' Because every value is explicit, reordering members changes nothing, but editing a value changes
' the code for that element.
Namespace Compilation.ShortStack
Public Enum ShortStackMemoryElement
    ''' <summary>
    ''' The analog, binary and multi-state value groups each take four consecutive codes in the
    ''' order value, flag, reliability, event state: analog &amp;H0 to &amp;H3, binary &amp;H4 to
    ''' &amp;H7 and multi-state &amp;H8 to &amp;HB.
    ''' </summary>
    AnalogValue = &H0
    AnalogValueFlag = &H1
    AnalogValueReliability = &H2
    AnalogValueEventstate = &H3
    BinaryValue = &H4
    BinaryValueFlag = &H5
    BinaryValueReliability = &H6
    BinaryValueEventState = &H7
    MultiStateValue = &H8
    MultiStateValueFlag = &H9
    MultiStateValueReliability = &HA
    MultiStateValueEventState = &HB
    ''' <summary>
    ''' From hardware input on, event state comes before reliability. Hardware input also adds an
    ''' override code at &amp;HD, so its group spans &amp;HC to &amp;H10.
    ''' </summary>
    HardwareInput = &HC
    HardwareInputOverride = &HD
    HardwareInputFlag = &HE
    HardwareInputEventState = &HF
    HardwareInputReliability = &H10
    ''' <summary>
    ''' The UpdateReceived codes of the hardware, sensor and wireless inputs are &amp;H81, &amp;H82
    ''' and &amp;H80, so wireless, declared last of the three, has the lowest.
    ''' </summary>
    HardwareInputUpdateReceived = &H81
    SensorInput = &H11
    SensorInputFlag = &H12
    SensorInputEventState = &H13
    SensorInputReliability = &H14
    SensorInputUpdateReceived = &H82
    WirelessInput = &H15
    WirelessInputFlag = &H16
    WirelessInputEventState = &H17
    WirelessInputReliability = &H18
    WirelessInputUpdateReceived = &H80
    ''' <summary>
    ''' RSSI takes &amp;HAA, between LightSunblindInputUpdateReceived (&amp;HA9) and
    ''' LightOutputDaliReliability (&amp;HAB).
    ''' </summary>
    WirelessInputRSSI = &HAA
    HardwareOutput = &H19
    HardwareOutputFlag = &H1A
    HardwareOutputEventState = &H1B
    HardwareOutputReliability = &H1C
    ''' <summary>
    ''' Hardware output codes are spread out: &amp;H19 to &amp;H1C for the basic four, &amp;H3A and
    ''' &amp;H3B here, &amp;H49 to &amp;H4B for floating, &amp;H58 for priority override, and
    ''' &amp;H66, &amp;H6E and &amp;H6F further down.
    ''' </summary>
    HardwareOutputOnFor = &H3A
    HardwareOutputTimeLeft = &H3B
    HardwareOutputFloatingPosition = &H49
    HardwareOutputFloatingOpenState = &H4A
    HardwareOutputFloatingCloseState = &H4B
    HardwareOutputPriorityOverride = &H58
    WirelessOutput = &H1D
    WirelessOutputFlag = &H1E
    WirelessOutputEventState = &H1F
    WirelessOutputReliability = &H20
    WirelessOutputPriorityOverride = &H59
    CalendarCurrentState = &H21
    CalendarNextState = &H22
    CalendarTimeToNextState = &H23
    CalendarFlag = &H24
    CalendarEventState = &H25
    CalendarReliability = &H26
    ScheduleCurrentState = &H27
    ScheduleNextState = &H28
    ScheduleTimeToNextState = &H29
    ScheduleFlag = &H2A
    ScheduleEventState = &H2B
    ScheduleReliability = &H2C
    ''' <summary>
    ''' The other network variable codes are &amp;H7B to &amp;H7D and &amp;H7F.
    ''' </summary>
    NetworkVariableInputValue = &H70
    NetworkVariableOutputValue = &H71
    ''' <summary>
    ''' TimerEnable and TimerReset are declared after the loop group but take &amp;H38 and &amp;H39.
    ''' </summary>
    Timer = &H2E
    InternalTimer = &H2F
    InternalVariable = &H30
    ''' <summary>
    ''' The loop group runs from &amp;H31 to &amp;H37, skips &amp;H38 to &amp;H3B (used by the timer
    ''' and hardware output codes), then continues from &amp;H3C to &amp;H48.
    ''' </summary>
    LoopValue = &H31
    LoopFlag = &H32
    LoopEventState = &H33
    LoopReliability = &H34
    LoopProportionalBand = &H35
    LoopIntegralTime = &H36
    LoopDerivativeTime = &H37
    LoopBias = &H3C
    LoopDeadBand = &H3D
    LoopRampTime = &H3E
    LoopSaturationTime = &H3F
    LoopAction = &H40
    LoopSaturationHighLimitEnable = &H41
    LoopSaturationLowLimitEnable = &H42
    LoopEnable = &H43
    LoopFeadback = &H44
    LoopSaturationStatus = &H45
    LoopManipulatedVariable = &H46
    LoopControlledVariable = &H47
    LoopSetpoint = &H48
    TimerEnable = &H38
    TimerReset = &H39
    SmartVueRegister = &H53
    SmartVueCondition = &H54
    SmartVueRegisterUpdate = &H6C
    DiffPressureZeroCalib = &H4C
    DiffPressureValue = &H4D
    InternalActuatorDamperPosition = &H4E
    InternalActuatorGetOpen = &H4F
    InternalActuatorGetClose = &H50
    InternalActuatorSpeed = &H51
    InternalActuatorDirection = &H52
    InternalActuatorDamperFeedback = &H5A
    InternalActuatorPriorityOverride = &H5B
    ''' <summary>
    ''' Codes &amp;H5C to &amp;H6B cover the external, update-received and ForceCov entries, and the
    ''' ForceCov entries run &amp;H63 to &amp;H6B in declaration order.
    ''' </summary>
    ExternalState = &H5C
    ExternalForceExecute = &H5D
    ExternalUpdateReceived = &H5E
    AnalogValueUpdateReceived = &H5F
    BinaryUpdateReceived = &H60
    MultistateUpdateReceived = &H61
    OutputUpdateReceived = &H62
    HardwareInputForceCov = &H63
    WirelessInputForceCov = &H64
    SensorInputForceCov = &H65
    HardwareOutputForceCov = &H66
    WirelessOutputForceCov = &H67
    AnalogValueForceCov = &H68
    BinaryValueForceCov = &H69
    MultistateValueForceCov = &H6A
    LoopForceCov = &H6B
    VavDamperInitalize = &H6D
    HardwareOutputOverrideValue = &H6E
    HardwareOutputOverrideSwitch = &H6F
    ''' <summary>
    ''' This member has the same value as NetworkVariableInputValue, and the next member equals
    ''' NetworkVariableOutputValue. Each pair therefore compares equal, and converting either number
    ''' to a name yields only one name of the pair.
    ''' </summary>
    HardwareOutputEffectiveValue = &H70
    HardwareInputAlarmValue = &H71
    WirelessInputAlarmValue = &H72
    SmartVueInputAlarmValue = &H73
    BinaryValueAlarmValue = &H74
    AnalogValueAlarmSetpoint = &H75
    OutputAlarmValue = &H76
    ''' <summary>
    ''' Constant codes run from &amp;H77 to &amp;H7A.
    ''' </summary>
    NumericConstant = &H77
    BooleanConstant = &H78
    EnumConstant = &H79
    SetpointConstant = &H7A
    NetworkVariableFanInCount = &H7B
    NetworkVariableInputTypeIndex = &H7C
    NetworkVariableOutputTypeIndex = &H7D
    NetworkVariableUpdate = &H7F
    ''' <summary>
    ''' Light output codes run from &amp;H83 to &amp;H8C, while its DALI reliability and flag codes
    ''' are &amp;HAB and &amp;HAC.
    ''' </summary>
    LightOutputCommand = &H83
    LightOutputFeedback = &H84
    LightOutputRuntime = &H85
    LightOutputDimmingEnable = &H86
    LightOutputFunction = &H87
    LightOutputFlag = &H88
    LightOutputReliability = &H89
    LightOutputEventState = &H8A
    LightOutputPriorityOverride = &H8B
    LightOutputForceExecute = &H8C
    LightOutputDaliReliability = &HAB
    LightOutputDaliFlag = &HAC
    ''' <summary>
    ''' Sunblind output codes are &amp;H8D to &amp;H97, smart button codes &amp;H98 to &amp;H9D, and
    ''' multi sensor codes &amp;H9E to &amp;HA3.
    ''' </summary>
    SunblindOutputFunction = &H8D
    SunblindOutputRotation = &H8E
    SunblindOutputTranslation = &H8F
    SunblindOutputRotationFeedback = &H90
    SunblindOutputTranslationFeedback = &H91
    SunblindOutputRuntime = &H92
    SunblindOutputFlag = &H93
    SunblindOutputReliability = &H94
    SunblindOutputEventState = &H95
    SunblindOutputPriorityOverride = &H96
    SunblindOutputForceExecute = &H97
    SmartButtonInput = &H98
    SmartButtonOutput = &H99
    SmartButtonFlag = &H9A
    SmartButtonEventState = &H9B
    SmartButtonReliability = &H9C
    SmartButtonUpdate = &H9D
    MultiSensorInput = &H9E
    MultiSensorOutput = &H9F
    MultiSensorFlag = &HA0
    MultiSensorEventState = &HA1
    MultiSensorReliability = &HA2
    MultiSensorUpdate = &HA3
    LcdScreenReliability = &HA4
    LightSunblindInput = &HA5
    LightSunblindInputFlag = &HA6
    LightSunblindInputEventState = &HA7
    LightSunblindInputReliability = &HA8
    LightSunblindInputUpdateReceived = &HA9
    ''' <summary>
    ''' The generic extension codes, &amp;HAD to &amp;HB0, are the highest in the enum.
    ''' </summary>
    GenericExtensionInput = &HAD
    GenericExtensionOutput = &HAE
    GenericExtensionBitInput = &HAF
    GenericExtensionBitOutput = &HB0

End Enum
End Namespace
