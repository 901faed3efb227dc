/*
 * Gives every value a BACnet/IP user program can store or fetch a fixed integer slot code, listed
 * by the object kind it belongs to rather than in numeric order. Codes are sparse, and each
 * group's later slots sit in runs shared with the same slot kind of other groups, so a new
 * member's number has to be checked against the whole enum, not only its neighbours. Members
 * assigned from another member are equal to it. DefaultValue attributes from System.ComponentModel
 * and DefaultValueOfGroup attributes from the device configuration namespace attach default values
 * to a few slots.
 */
using System.ComponentModel;
using Braretix.Emulator.Device.Configuration;

namespace Braretix.Emulator.Device.ControlEngine.IP
{
    /// <summary>
    /// Identify each available memory element for storing and retrieving values by user programs for the BACnet/IP TOT target.
    /// </summary>
    public enum IPMemoryElement
    {
        /// <summary>
        /// The analog value group holds codes 0 to 3 and then 85, 171 and 213, each in a shared
        /// run: priority overrides fill 85 to 91 except 90, trigger broadcasts start at 171, and
        /// alarm inhibits spread over 205 to 219 with gaps.
        /// </summary>
        AnalogValue = 0,
        AnalogValueFlag = 1,
        AnalogValueReliability = 2,
        AnalogValueEventstate = 3,
        AnalogValuePriorityOverride = 85,
        AnalogValueTriggerBroadcast = 171,
        AnalogValueAlarmInhibit = 213,

        /// <summary>
        /// Reset slots are not a fixed distance from the counters they clear. Binary value 177 and
        /// 178 reset at 183 and 184 (+6), hardware input 181 and 182 at 185 and 186 (+4), and
        /// hardware output 179 and 180 at 187 and 188 (+8), so pair them by name.
        /// </summary>
        BinaryValue = 4,
        BinaryValueFlag = 5,
        BinaryValueReliability = 6,
        BinaryValueEventState = 7,
        BinaryValuePriorityOverride = 87,
        BinaryValueTriggerBroadcast = 172,
        BinaryValueChangeOfStateCount = 177,
        BinaryValueElapsedActiveTime = 178,
        BinaryValueResetChangeOfStateCount = 183,
        BinaryValueResetElapsedActiveTime = 184,
        BinaryValueAlarmInhibit = 214,

        MultiStateValue = 8,
        MultiStateValueFlag = 9,
        MultiStateValueReliability = 10,
        MultiStateValueEventState = 11,
        MultiStateValuePriorityOverride = 86,
        MultiStateValueTriggerBroadcast = 173,
        MultiStateValueAlarmInhibit = 215,

        HardwareInput = 12,
        HardwareInputOverride = 13,
        HardwareInputFlag = 14,
        HardwareInputEventState = 15,
        HardwareInputReliability = 16,
        /// <summary>
        /// Update-received codes for the three basic input kinds are 128 wireless, 129 hardware and
        /// 130 sensor, not in the order the groups are declared.
        /// </summary>
        HardwareInputUpdateReceived = 129,
        /// <summary>
        /// The input base resource's update-received slot: same as HardwareInputUpdateReceived.
        /// </summary>
        UpdateReceived = HardwareInputUpdateReceived,
        HardwareInputValueTriggerBroadcast = 174,
        HardwareInputChangeOfStateCount = 181,
        HardwareInputElapsedActiveTime = 182,
        HardwareInputResetChangeOfStateCount = 185,
        HardwareInputResetElapsedActiveTime = 186,
        HardwareInputAlarmInhibit = 206,

        SensorInput = 17,
        SensorInputFlag = 18,
        SensorInputEventState = 19,
        SensorInputReliability = 20,
        SensorInputUpdateReceived = 130,
        SensorInputAlarmInhibit = 211,

        WirelessInput = 21,
        WirelessInputFlag = 22,
        WirelessInputEventState = 23,
        WirelessInputReliability = 24,
        WirelessInputUpdateReceived = 128,

        HardwareOutput = 25,
        HardwareOutputFlag = 26,
        HardwareOutputEventState = 27,
        HardwareOutputReliability = 28,
        HardwareOutputOnFor = 58,
        HardwareOutputTimeLeft = 59,
        HardwareOutputValueTriggerBroadcast = 175,
        HardwareOutputChangeOfStateCount = 179,
        HardwareOutputElapsedActiveTime = 180,
        HardwareOutputResetChangeOfStateCount = 187,
        HardwareOutputResetElapsedActiveTime = 188,
        HardwareOutputAlarmInhibit = 207,

        HardwareOutputFloatingPosition = 73,
        HardwareOutputFloatingOpenState = 74,
        HardwareOutputFloatingCloseState = 75,
        HardwareOutputPriorityOverride = 88,

        WirelessOutput = 29,
        WirelessOutputFlag = 30,
        WirelessOutputEventState = 31,
        WirelessOutputReliability = 32,
        WirelessOutputPriorityOverride = 89,

        CalendarCurrentState = 33,
        CalendarNextState = 34,
        CalendarTimeToNextState = 35,
        CalendarFlag = 36,
        CalendarEventState = 37,
        CalendarReliability = 38,

        ScheduleCurrentState = 39,
        ScheduleNextState = 40,
        ScheduleTimeToNextState = 41,
        ScheduleFlag = 42,
        ScheduleEventState = 43,
        ScheduleReliability = 44,

        NetworkValue = 45,
        NetworkValueStatus = 92,
        NetworkValueTrigger = 93,
        NetworkValueUpdateReceived = 94,

        Timer = 46,
        InternalTimer = 47,
        InternalVariable = 48,

        LoopValue = 49,
        LoopFlag = 50,
        LoopEventState = 51,
        LoopReliability = 52,
        LoopProportionalBand = 53,
        LoopIntegralTime = 54,
        LoopDerivativeTime = 55,
        LoopBias = 60,
        LoopDeadBand = 61,
        LoopRampTime = 62,
        LoopSaturationTime = 63,
        LoopAction = 64,
        LoopSaturationHighLimitEnable = 65,
        LoopSaturationLowLimitEnable = 66,
        LoopEnable = 67,
        LoopFeadback = 68,
        LoopSaturationStatus = 69,
        LoopManipulatedVariable = 70,
        LoopControlledVariable = 71,
        LoopSetpoint = 72,
        LoopValueTriggerBroadcast = 176,

        TimerEnable = 56,
        TimerReset = 57,

        SmartVueRegister = 83,
        SmartVueCondition = 84,
        SmartVueRegisterUpdate = 108,

        DiffPressureZeroCalib = 76,
        DiffPressureValue = 77,
        DiffPressureAlarmInhibit = 217,

        InternalActuatorDamperPosition = 78,
        InternalActuatorGetOpen = 79,
        InternalActuatorGetClose = 80,
        InternalActuatorSpeed = 81,
        InternalActuatorDirection = 82,
        InternalActuatorDamperFeedback = 90,
        /// <summary>
        /// The damper position feedback resource's only element: same slot as
        /// InternalActuatorDamperFeedback.
        /// </summary>
        Value = InternalActuatorDamperFeedback,
        InternalActuatorPriorityOverride = 91,
        InternalActuatorCommandAlarmInhibit = 219,
        InternalActuatorPositionAlarmInhibit = 218,
        /// <summary>
        /// Damper type bytes and pressure max scale: written by the resources' configuration only, the engine
        /// ignores them (free slots).
        /// </summary>
        InternalActuatorDamperTypeMsb = 119,
        InternalActuatorDamperTypeLsb = 120,
        DiffPressureMaxScale = 121,

        /// <summary>
        /// ExternalState, ExternalForceExecute and ExternalUpdateReceived reuse 92 to 94, the codes
        /// of NetworkValueStatus, NetworkValueTrigger and NetworkValueUpdateReceived. Each pair
        /// compares equal, a switch cannot list both as separate cases, and turning 92 back into a
        /// name may give either member.
        /// </summary>
        ExternalState = 92,
        ExternalForceExecute = 93,
        ExternalUpdateReceived = 94,
        AnalogValueUpdateReceived = 95,
        BinaryUpdateReceived = 96,
        MultistateUpdateReceived = 97,
        OutputUpdateReceived = 98,

        /// <summary>
        /// Force-COV slots run without gaps from 99 to 107, one per object kind, and 108 right
        /// after belongs to SmartVueRegisterUpdate.
        /// </summary>
        HardwareInputForceCov = 99,
        WirelessInputForceCov = 100,
        SensorInputForceCov = 101,
        HardwareOutputForceCov = 102,
        WirelessOutputForceCov = 103,
        AnalogValueForceCov = 104,
        BinaryValueForceCov = 105,
        MultistateValueForceCov = 106,
        LoopForceCov = 107,

        VavDamperInitalize = 109,

        HardwareOutputOverrideValue = 110,

        HardwareOutputOverrideSwitch = 111,

        HardwareOutputEffectiveValue = 112,

        HardwareInputAlarmValue = 113,

        WirelessInputAlarmValue = 114,

        SmartVueInputAlarmValue = 115,
        BinaryValueAlarmValue = 116,
        AnalogValueAlarmSetpoint = 117,
        HardwareOutputAlarmValue = 118,

        LightOutputCommand = 131,
        LightOutputFeedback = 132,
        LightOutputRuntime = 133,
        LightOutputDimmingEnable = 134,
        LightOutputFunction = 135,
        LightOutputFlag = 136,
        LightOutputReliability = 137,
        LightOutputEventState = 138,
        LightOutputPriorityOverride = 139,
        LightOutputForceExecute = 140,
        LightOutputDaliReliability = 171,
        LightOutputDaliFlag = 172,
        LightOutputTriggerBroadcast = 193,
        LightOutputAlarmInhibit = 209,

        SunblindOutputFunction = 141,
        SunblindOutputRotation = 142,
        SunblindOutputTranslation = 143,
        SunblindOutputRotationFeedback = 144,
        SunblindOutputTranslationFeedback = 145,
        SunblindOutputRuntime = 146,
        SunblindOutputFlag = 147,
        SunblindOutputReliability = 148,
        SunblindOutputEventState = 149,
        SunblindOutputPriorityOverride = 150,
        SunblindOutputForceExecute = 151,
        SunblindOutputTriggerBroadcast = 194,
        SunblindOutputAlarmInhibit = 216,

        SmartButtonInput = 152,
        SmartButtonOutput = 153,
        SmartButtonFlag = 154,
        SmartButtonEventState = 155,
        SmartButtonReliability = 156,
        SmartButtonUpdate = 157,

        /// <summary>
        /// MultiSensorInput has a plain DefaultValue of 1 and four DefaultValueOfGroup attributes,
        /// each pairing one value (NaN, 0, 1, -1) with a list of integers; the lists 0, 3, 4 / 1,
        /// 2, 5 / 6 / 16 share no integer.
        /// </summary>
        [DefaultValueOfGroup(float.NaN, 0, 3, 4)]
        [DefaultValueOfGroup(0, 1, 2, 5)]
        [DefaultValueOfGroup(1, 6)]
        [DefaultValueOfGroup(-1, 16)]
        [DefaultValue(1)]
        MultiSensorInput = 158,
        MultiSensorOutput = 159,
        /// <summary>
        /// Flag, reliability and update defaults are fixed at 2, 12 and 0; MultiSensorOutput and
        /// MultiSensorEventState carry no default attribute.
        /// </summary>
        [DefaultValue(2)]
        MultiSensorFlag = 160,
        MultiSensorEventState = 161,
        [DefaultValue(12)]
        MultiSensorReliability = 162,
        [DefaultValue(0)]
        MultiSensorUpdate = 163,

        LcdScreenReliability = 164,

        LightSunblindInput = 165,
        LightSunblindInputFlag = 166,
        LightSunblindInputEventState = 167,
        LightSunblindInputReliability = 168,
        LightSunblindInputUpdateReceived = 169,
        LightSunblindInputTriggerBroadcast = 195,
        LightSunblindInputAlarmInhibit = 208,

        TrendLogTrigger = 170,

        ModbusValue = 189,
        ModbusError = 190,
        ModbusUpdateReceived = 191,
        ModbusPointTrigger = 192,

        GenericExtensionInput = 196,
        GenericExtensionOutput = 197,
        /// <summary>
        /// The generic extension output resource's element: same slot as GenericExtensionOutput.
        /// </summary>
        GenericExtension = GenericExtensionOutput,

        /// <summary>
        /// Notification class counters take 220 to 226, right after the last alarm inhibit at 219;
        /// the run has no normal-acknowledged count.
        /// </summary>
        NotificationClassNormalUnackCount = 220,
        NotificationClassFaultAckCount = 221,
        NotificationClassFaultUnackCount = 222,
        NotificationClassOffNormalAckCount = 223,
        NotificationClassOffNormalUnackCount = 224,
        NotificationClassHasUnackFault = 225,
        NotificationClassHasUnackOffNormal = 226,

        ByteLightGroup = 198,
        ByteLightGroupFlag = 199,
        ByteLightGroupEventState = 200,
        ByteLightGroupReliability = 201,
        ByteLightGroupPriorityOverride = 202,
        ByteLightGroupTriggerBroadcast = 203,
        ByteLightGroupAlarmSetpoint = 204,
        ByteLightGroupAlarmInhibit = 205,

        /// <summary>
        /// ByteLightGroupIndicate sits at 227, after the notification class run, rather than with
        /// its group at 198 to 205.
        /// </summary>
        ByteLightGroupIndicate = 227,

        /// <summary>
        /// SmartSense codes are out of numeric order: enable is 269 and reliability 295, above the
        /// input run 260 to 265 and the value pair 267 and 268; no member uses 266.
        /// </summary>
        SmartSenseEnable = 269,
        SmartSenseReliability = 295,
        /// <summary>
        /// float.NaN compares unequal to every number, itself included, so code checking whether
        /// one of these NaN defaults is still in place must use float.IsNaN rather than ==.
        /// </summary>
        [DefaultValue(float.NaN)]
        SmartSenseInput = 260,
        SmartSenseInputFlag = 261,
        SmartSenseInputEventState = 262,
        SmartSenseInputReliability = 263,
        SmartSenseInputAlarmValue = 264,
        SmartSenseInputAlarmInhibit = 265,
        [DefaultValue(float.NaN)]
        SmartSenseValue = 267,
        SmartSenseValueUpdate = 268,

        /// <summary>
        /// MBusPointValue and MBusTrigger spell MBus while the reliability and update slots spell
        /// Mbus; the four codes run 275 to 278 without gaps.
        /// </summary>
        [DefaultValue(float.NaN)]
        MBusPointValue = 275,
        MbusPointReliability = 276,
        MbusPointValueUpdate = 277,
        MBusTrigger = 278,
    };
}
