/*
 * Analog alarm whose limits move with a setpoint: the real limits are the configured high and low
 * offsets plus Setpoint, and a deadband between off-normal and normal gives hysteresis. For
 * example, HighLimit 5, LowLimit -5, Setpoint 20 and Deadband 1 give real limits 25 and 15. With
 * those values 26 is off-normal, 24.5 is neither, and 23 is normal.
 */
using Braretix.Emulator.Device.DeviceEmulators;

namespace Braretix.Emulator.Device.Bacnet.Alarm
{
    /// <summary>
    /// Bacnet Analog alarm
    /// </summary>
    public class BacnetAnalogAlarm : BacnetAlarm<float>
    {
        #region properties

        public bool HighLimitEnabled { get; private set; }

        public float HighLimit { get; private set; }

        public bool LowLimitEnabled { get; private set; }

        public float LowLimit { get; private set; }

        public float Deadband { get; private set; }

        private float m_SetPoint = 0;
        public float Setpoint
        {
            get
            {
                return m_SetPoint;
            }
            set
            {
                // Every assignment recomputes both real limits and re-evaluates, even when the
                // setpoint is unchanged.
                m_SetPoint = value;
                RealHighLimit = HighLimit + Setpoint;
                RealLowLimit = LowLimit + Setpoint;

                LoggingProvider.Bacnet.Debug($"Setpoint changed: REAL_HIGH_LIMIT={RealHighLimit} REAL_LOW_LIMIT={RealLowLimit}");

                //Evaluate if alarm state changed
                Evaluate();
            }

        }
        /// <summary>
        /// Publicly settable, but a direct set triggers no evaluation and is overwritten at the
        /// next Setpoint change.
        /// </summary>
        public float RealHighLimit { get; set; }

        public float RealLowLimit { get; set; }

        #endregion

        #region constructor
        public BacnetAnalogAlarm(bool highLimitEnabled, float highLimit, bool lowLimitEnabled, float lowLimit, float deadband, int timeDelay, TimeService service)
            : this(true, highLimitEnabled, highLimit, lowLimitEnabled, lowLimit, deadband, timeDelay, 0, service)
        {
        }

        public BacnetAnalogAlarm(bool enabled, bool highLimitEnabled, float highLimit, bool lowLimitEnabled, float lowLimit, float deadband, int timeDelay, int timeDelayNormal, TimeService service)
            : base(enabled, timeDelay, timeDelayNormal, service)
        {
            HighLimitEnabled = highLimitEnabled;
            // The real limits start equal to the offsets, matching a setpoint of zero.
            HighLimit = RealHighLimit = highLimit;

            LowLimitEnabled = lowLimitEnabled;
            LowLimit = RealLowLimit = lowLimit;

            Deadband = deadband;
        }

        #endregion

        #region implemented abstract members

        protected override bool IsOffNormal()
        {
            // With LastValue still null both comparisons are false, so having no value yet is
            // never off-normal.
            return (HighLimitEnabled && LastValue > RealHighLimit) ||
                (LowLimitEnabled && LastValue < RealLowLimit);

        }

        protected override bool IsNormal()
        {
            // A disabled side always passes; with no value yet, any enabled side fails, so the
            // alarm is then neither normal nor off-normal.
            return (!HighLimitEnabled || LastValue < (RealHighLimit - Deadband)) &&
                   (!LowLimitEnabled || LastValue > (RealLowLimit + Deadband));
        }

        #endregion
    }
}
