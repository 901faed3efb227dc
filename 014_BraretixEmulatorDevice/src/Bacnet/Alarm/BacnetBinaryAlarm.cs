/*
 * Binary alarm that is off-normal exactly when the last value equals AlarmValue and normal
 * otherwise, so no value falls between the two states. Changing AlarmValue re-evaluates
 * immediately.
 */
using Braretix.Network.Data.Bacnet;
using System;
using Braretix.Emulator.Device.DeviceEmulators;

namespace Braretix.Emulator.Device.Bacnet.Alarm
{
    /// <summary>
    /// Bacnet Binary alarm
    /// </summary>
    public class BacnetBinaryAlarm : BacnetAlarm<BinaryPV>
    {
        private BinaryPV m_AlarmValue;

        public BinaryPV AlarmValue
        {
            get
            {
                return m_AlarmValue;
            }
            set
            {
                m_AlarmValue = value;
                LoggingProvider.Bacnet.Trace($"Binded alarm value changed to {m_AlarmValue}");
                Evaluate();
            }
        }

        #region constructor
        public BacnetBinaryAlarm(BinaryPV alarmValue, int timeDelay, TimeService service)
            : this(true, alarmValue, timeDelay, 0, service)
        {
        }

        public BacnetBinaryAlarm(bool enabled, BinaryPV alarmValue, int timeDelay, int timeDelayNormal, TimeService service)
            : base(enabled, timeDelay, timeDelayNormal, service)
        {
            m_AlarmValue = alarmValue;
        }

        #endregion

        #region public methods

        public override void Evaluate(float? actualValue)
        {
            // The nullable float is boxed, so null becomes 0; other values round half to even, so
            // 0.5 gives 0 and 0.6 gives 1, before the cast to BinaryPV.
            Evaluate((BinaryPV)Convert.ToInt32(actualValue));
        }

        #endregion

        #region implemented abstract members
        protected override bool IsOffNormal()
        {
            return IsNormal() == false;
        }

        protected override bool IsNormal()
        {
            // A null LastValue differs from any AlarmValue, so before the first reading the alarm
            // reads as normal.
            return LastValue != AlarmValue;
        }

        #endregion
    }
}
