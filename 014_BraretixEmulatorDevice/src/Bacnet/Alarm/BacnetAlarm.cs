/*
 * Tracks a monitored value and raises the alarm-changed event with true for off-normal and false
 * for normal, either at once or after a delay run by a shared TimeService. Readings enter through
 * Evaluate, repeats of LastValue are dropped, and the parameterless Evaluate decides. Subclasses
 * define the two states and may hook OnAlarmHandled. The event carries the current state rather
 * than a transition, so the same value can be raised several times in a row.
 */
using System;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device;

namespace Braretix.Emulator.Device.Bacnet.Alarm
{
    public class EventhangedEventArgs : EventArgs
    {
        public bool IsOn { get; private set; }
        public EventhangedEventArgs(bool isOn)
        {
            IsOn = isOn;
        }
    }
    /// <summary>
    /// Bacnet Alarm
    /// </summary>
    public abstract class BacnetAlarm<T> : IAlarm, IDisposable
        where T : struct
    {
        private TimeService m_TimerService;

        private bool m_IsEnabled;
        public bool IsEnabled
        {
            get
            {
                return m_IsEnabled;
            }
            set
            {
                // Setting the same value does nothing; a change re-evaluates at once.
                if (IsEnabled == value)
                {
                    return;
                }
                m_IsEnabled = value;
                LoggingProvider.Bacnet.Debug("Alarm value is " + (IsEnabled ? "Enabled" : "Disabled"));
                Evaluate();
            }
        }

        /// <summary>
        /// Null until the first reading; the subclass state checks compare against it.
        /// </summary>
        protected T? LastValue { get; private set; }

        public int TimeDelay { get; private set; }

        public int TimeDelayNormal { get; private set; }

        #region constructor

        public BacnetAlarm(bool enabled, int timeDelay, int timeDelayNormal, TimeService service)
        {
            TimeDelay = timeDelay;
            TimeDelayNormal = timeDelayNormal;

            // Stored in the field directly, so construction evaluates nothing and raises no event.
            m_IsEnabled = enabled;
            m_TimerService = service;
        }

        #endregion

        #region events
        /// <summary>
        /// Event triggered when the alarm state changed
        /// </summary>
        public event AlarmChangedEventDelegate AlarmChangedEventHandler;

        private void NotifyAlarmChanged(bool isOn)
        {
            if (AlarmChangedEventHandler != null)
            {
                AlarmChangedEventHandler(this, new EventhangedEventArgs(isOn));
            }
        }

        #endregion

        #region public methods
        /// <summary>
        /// Evaluate the alarm
        /// </summary>
        public virtual void Evaluate(float? actualValue)
        {
            // For an int T the conversion rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
            Evaluate((T)Convert.ChangeType(actualValue.Value, typeof(T)));
        }

        /// <summary>
        /// Evaluate the alarm
        /// </summary>
        protected void Evaluate(T value)
        {
            // A repeated reading returns before the parameterless Evaluate runs, so a pending
            // delay keeps running.
            if (object.Equals(value, LastValue))
                return;

            LastValue = value;
            Evaluate();
        }

        /// <summary>
        /// Evaluate the alarm
        /// </summary>
        protected void Evaluate()
        {
            LoggingProvider.Bacnet.Trace("Evaluating bacnet alarm");
            // Clears this alarm's timer registrations first, so a delay from an earlier evaluation
            // does not stay pending beside a new one.
            m_TimerService.UnregisterObjectForTimeIntervalNotification(this);

            // While disabled, an active off-normal state is cleared with a false event; no delay
            // is armed and OnAlarmHandled is skipped.
            if (!IsEnabled)
            {
                if (IsOffNormal())
                {
                    NotifyAlarmChanged(false);
                }
                return;
            }

            if (TimeDelay > 0 && IsOffNormal())
            {
                LoggingProvider.Bacnet.Trace("Delaying bacnet alarm");
                m_TimerService.RegisterForTimeIntervalNotification(OnDelayEnded, TimeDelay, 1);
            }
            else if (TimeDelayNormal > 0 && IsNormal())
            {
                LoggingProvider.Bacnet.Trace("Delaying bacnet alarm");
                m_TimerService.RegisterForTimeIntervalNotification(OnDelayEnded, TimeDelayNormal, 1);
            }
            else
            {
                // Notify alarm
                NotifyAlarm();
            }
            OnAlarmHandled();
        }

        protected virtual void OnAlarmHandled() { }

        /// <summary>
        /// Re-checks the state when the delay ends instead of reusing the state seen at
        /// registration.
        /// </summary>
        private void OnDelayEnded(object sender, EventArgs e)
        {
            // Notify alarm
            NotifyAlarm();
        }

        /// <summary>
        /// A reading that is neither off-normal nor normal, such as one inside an analog deadband,
        /// raises nothing.
        /// </summary>
        private void NotifyAlarm()
        {
            if (IsOffNormal())
            {
                NotifyAlarmChanged(true);
            }
            else if (IsNormal())
            {
                NotifyAlarmChanged(false);
            }
        }


        protected abstract bool IsOffNormal();

        protected abstract bool IsNormal();

        #endregion

        #region IDisposable implementation
        public void Dispose()
        {
            m_TimerService?.UnregisterObjectForTimeIntervalNotification(this);
        }
        #endregion
    }
}
