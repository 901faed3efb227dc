/*
 * Gives every value a BACnet/MS/TP user program can store or fetch a fixed integer slot code. Most
 * codes up to 169 match the IP target's enum for the same kind of slot, but above that the two
 * diverge. This enum has no trigger broadcast, alarm inhibit or change-of-state slots. A cast
 * between the two enums keeps only the number, so it does not map slots across targets.
 * Multi-sensor and generic extension members carry default-value attributes.
 */
using System.ComponentModel;
using Braretix.Emulator.Device.Configuration;

namespace Braretix.Emulator.Device.ControlEngine.MSTP
{
    /// <summary>
    /// Identify each available memory element for storing and retrieving values by user programs for the BACnet/MS/TP TEC target.
    /// </summary>
    public enum BacnetMstpMemoryElement
    {
        AnalogValue = 0,
        AnalogValueFlag = 1,
        AnalogValueReliability = 2,
        AnalogValueEventstate = 3,
        AnalogValuePriorityOverride = 85,

        BinaryValue = 4,
        BinaryValueFlag = 5,
        BinaryValueReliability = 6,
        BinaryValueEventState = 7,
        BinaryValuePriorityOverride = 87,

        MultiStateValue = 8,
        MultiStateValueFlag = 9,
        MultiStateValueReliability = 10,
        MultiStateValueEventState = 11,
        MultiStateValuePriorityOverride = 86,

        HardwareInput = 12,
        HardwareInputOverride = 13,
        HardwareInputFlag = 14,
        HardwareInputEventState = 15,
        HardwareInputReliability = 16,
        HardwareInputUpdateReceived = 129,

        SensorInput = 17,
        SensorInputFlag = 18,
        SensorInputEventState = 19,
        SensorInputReliability = 20,
        SensorInputUpdateReceived = 130,

        WirelessInput = 21,
        WirelessInputFlag = 22,
        WirelessInputEventState = 23,
        WirelessInputReliability = 24,
        WirelessInputUpdateReceived = 128,
        /// <summary>
        /// The signal strength slot, 170, exists only in this enum; on the IP target 170 is
        /// TrendLogTrigger, which is one reason a cast cannot carry a code between targets.
        /// </summary>
        WirelessInputRSSI = 170,

        HardwareOutput = 25,
        HardwareOutputFlag = 26,
        HardwareOutputEventState = 27,
        HardwareOutputReliability = 28,
        HardwareOutputOnFor = 58,
        HardwareOutputTimeLeft = 59,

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

        /// <summary>
        /// ExternalValue and the 92 to 94 point status, trigger and update-received codes match the
        /// IP target's NetworkValue codes. Here 92 to 94 are also ExternalState,
        /// ExternalForceExecute and ExternalUpdateReceived, so those pairs are equal values.
        /// </summary>
        ExternalValue = 45,
        ExternalPointStatus = 92,
        ExternalPointTrigger = 93,
        ExternalPointUpdateReceived = 94,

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

        TimerEnable = 56,
        TimerReset = 57,


        SmartVueRegister = 83,
        SmartVueCondition = 84,
        SmartVueRegisterUpdate = 108,

        /// <summary>
        /// Pressure zero calibration and value keep 76 and 77 as on the IP target; this target adds
        /// the sensor id at 178 but has no alarm inhibit slot.
        /// </summary>
        DiffPressureZeroCalib = 76,
        DiffPressureValue = 77,
        /// <summary>
        /// Sensor id of the pressure sensor: accepted and ignored by the resource (free slot).
        /// </summary>
        DiffPressureSensorId = 178,

        InternalActuatorDamperPosition = 78,
        InternalActuatorGetOpen = 79,
        InternalActuatorGetClose = 80,
        InternalActuatorSpeed = 81,
        InternalActuatorDirection = 82,
        InternalActuatorDamperFeedback = 90,
        /// <summary>
        /// The damper position feedback resource's element: same slot as
        /// InternalActuatorDamperFeedback.
        /// </summary>
        DpFeedbackPosition = InternalActuatorDamperFeedback,
        InternalActuatorPriorityOverride = 91,

        ExternalState = 92,
        ExternalForceExecute = 93,
        ExternalUpdateReceived = 94,
        /// <summary>
        /// Code 95 is named AnalogUpdateReceived here but AnalogValueUpdateReceived in the IP enum,
        /// so shared code that names members must use each target's spelling.
        /// </summary>
        AnalogUpdateReceived = 95,
        BinaryUpdateReceived = 96,
        MultistateUpdateReceived = 97,
        OutputUpdateReceived = 98,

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
        /// <summary>
        /// Reliability write that also erases the control properties; handled as LightOutputReliability (free slot).
        /// </summary>
        LightOutputReliabilityEraseCtrlProperties = 177,
        LightOutputEventState = 138,
        LightOutputPriorityOverride = 139,
        LightOutputForceExecute = 140,
        /// <summary>
        /// The DALI reliability and flag codes, 171 and 172, are the same as on the IP target, but
        /// here no other member shares them.
        /// </summary>
        LightOutputDaliReliability = 171,
        LightOutputDaliFlag = 172,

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

        SmartButtonInput = 152,
        SmartButtonOutput = 153,
        SmartButtonFlag = 154,
        SmartButtonEventState = 155,
        SmartButtonReliability = 156,
        SmartButtonUpdate = 157,

        /// <summary>
        /// These default attributes repeat those on the IP enum's multi-sensor members value for
        /// value; nothing in either enum ties the two copies together.
        /// </summary>
        [DefaultValueOfGroup(float.NaN, 0, 3, 4)]
        [DefaultValueOfGroup(0, 1, 2, 5)]
        [DefaultValueOfGroup(1, 6)]
        [DefaultValueOfGroup(-1, 16)]
        [DefaultValue(1)]
        MultiSensorInput = 158,
        MultiSensorOutput = 159,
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

        /// <summary>
        /// Generic extension slots take 173 to 176 here but 196 and 197 on the IP target, and only
        /// this target has the bit input and output pair; the two outputs default to NaN and 0.
        /// </summary>
        GenericExtensionInput = 173,
        [DefaultValue(float.NaN)]
        GenericExtensionOutput = 174,
        GenericExtensionBitInput = 175,
        [DefaultValue(0)]
        GenericExtensionBitOutput = 176,
    };
}
