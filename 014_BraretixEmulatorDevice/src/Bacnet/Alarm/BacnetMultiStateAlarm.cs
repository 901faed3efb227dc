/*
 * Multi-state alarm that is off-normal when the last value appears in AlarmValueList. After each
 * enabled evaluation it also raises a separate fault event, true when the value appears in
 * FaultValueList. Both lists are enumerated again on every check. Incoming floats become int
 * through the base conversion, so a reading of 2.5 is compared as 2.
 */
using System.Collections.Generic;
using System.Linq;
using Braretix.Emulator.Device.DeviceEmulators;

namespace Braretix.Emulator.Device.Bacnet.Alarm
{
    /// <summary>
    /// Bacnet multistate alarm
    /// </summary>
    public class BacnetMultiStateAlarm : BacnetAlarm<int>
    {
        #region properties

        public IEnumerable<uint> AlarmValueList { get; private set; }

        public IEnumerable<uint> FaultValueList { get; private set; }

        #endregion

        #region constructor
        public BacnetMultiStateAlarm(IEnumerable<uint> alarmValueList, IEnumerable<uint> faultValueList, int timeDelay, TimeService service)
            : this(true, alarmValueList, faultValueList, timeDelay, 0, service)
        {
        }

        public BacnetMultiStateAlarm(bool enabled, IEnumerable<uint> alarmValueList, IEnumerable<uint> faultValueList, int timeDelay, int timeDelayNormal, TimeService service)
            : base(enabled, timeDelay, timeDelayNormal, service)
        {
            AlarmValueList = alarmValueList;
            FaultValueList = faultValueList;
        }

        #endregion

        #region events

        /// <summary>
        /// Declared inside this class and carrying the same args type as the alarm event.
        /// </summary>
        public delegate void FaultChangedEventDelegate(object sender, EventhangedEventArgs args);

        /// <summary>
        /// Alarm state changed event
        /// </summary>
        public event FaultChangedEventDelegate FaultChangedEventHandler;

        private void NotifyFaultChanged(bool isOn)
        {
            if (FaultChangedEventHandler != null)
            {
                FaultChangedEventHandler(this, new EventhangedEventArgs(isOn));
            }
        }

        #endregion

        #region implemented abstract members
        /// <summary>
        /// Runs after every enabled evaluation, whichever branch it took. So the fault event fires
        /// even while a delay is pending and may repeat the same state; it never runs while the
        /// alarm is disabled.
        /// </summary>
        protected override void OnAlarmHandled()
        {
            if (FaultValueList.Any((fault) => fault == LastValue))
            {
                NotifyFaultChanged(true);
            }
            else
            {
                NotifyFaultChanged(false);
            }
        }

        protected override bool IsOffNormal()
        {
            // Each uint entry is compared with the int value after both widen to a common type; a
            // null or negative value matches no entry.
            return AlarmValueList.Any((value) => value == LastValue);
        }

        protected override bool IsNormal()
        {
            return IsOffNormal() == false;
        }

        #endregion
    }
}
