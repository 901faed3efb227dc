/*
 * Enumerations for timer settings and property selection. Description attributes give display
 * text, which for TimerDirection is "Up" and "Down" rather than the member names. PropertyType
 * members take implicit values from 0 for PresentValue to 15 for Enable.
 */
using System.ComponentModel;

namespace Braretix.Emulator.Device.Configuration.Common
{
    public enum TimerTimeBase
    {
        [Description("Seconds")]
        Seconds,
        [Description("Minutes")]
        Minutes,
        [Description("Hours")]
        Hours,
        [Description("Days")]
        Days
    }

    public enum TimerDirection
    {
        [Description("Up")]
        CountUp,
        [Description("Down")]
        CountDown
    }

    public enum PropertyType
    {
        PresentValue,
        ControlledVariableValue,
        SaturationState,
        Setpoint,
        Feedback,
        ProportionalBand,
        IntegralTime,
        DerivativeTime,
        Deadband,
        Bias,
        RampTime,
        SaturationTime,
        Action,
        SaturationLowLimitEnable,
        SaturationHighLimitEnable,
        Enable
    }
}
