/*
 * Exposes a timer resource and a multi-state value resource to a memory-element interface that
 * reads and writes single floats keyed by an integer code cast to BacnetMstpMemoryElement. The
 * attributes give each class a resource name, tie it to the MSTP emulator and list the element
 * codes it serves. Reads turn the resource state into a float and return NaN for codes they do not
 * handle. Writes turn the float back into typed state, except the multi-state present value, which
 * goes through the property write path. The multi-state value also builds its alarm from the
 * standard object's alarm settings.
 */
using System;
using System.Linq;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Model;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;

namespace Braretix.Emulator.Device.Configuration.MSTP
{
    #region [Timer]
    [MstpResourceCharacteristics("Timer")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MemoryElementSupport(BacnetMstpMemoryElement.Timer, BacnetMstpMemoryElement.TimerEnable, BacnetMstpMemoryElement.TimerReset)]
    public class MstpTimerResource : BaseTimerResource, IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        public MstpTimerResource(ResourceManager manager) : base(manager)
        {
        }

        public float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.Timer:
                    // Value holds seconds, and the read divides it into the configured time base:
                    // 90 with Minutes reads 1.5, and with Hours reads 0.025. An unrecognised base
                    // returns the raw seconds.
                    switch (this.TimeBase.Value)
                    {
                        case TimerTimeBase.Seconds:
                            return (float)Value.Value;
                        case TimerTimeBase.Minutes:
                            return (float)Value.Value / 60.0f;
                        case TimerTimeBase.Hours:
                            return (float)Value.Value / 3600.0f;
                        case TimerTimeBase.Days:
                            return (float)Value.Value / 86400.0f;
                        default:
                            return (float)Value.Value;
                    }
                case BacnetMstpMemoryElement.TimerEnable:
                    // Reads 1 when the timer is enabled and 0 when it is disabled.
                    return Convert.ToSingle(Enabled.Value);
                default:
                    // TimerReset is write-only here, so reading it falls to this branch, as does
                    // any other code, and yields NaN.
                    return float.NaN;
            }
        }

        public void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.Timer:
                    // The written float is cast straight to int with no time base conversion, so
                    // 1.9 stores 1 in Value whatever the base is.
                    Value.Value = (int)value;
                    break;
                case BacnetMstpMemoryElement.TimerEnable:
                    // Convert.ToBoolean treats any non-zero float as true, and NaN is non-zero, so
                    // without this guard a NaN write would enable the timer.
                    if (float.IsNaN(value))
                    {
                        value = 0;
                    }
                    Enabled.Value = Convert.ToBoolean(value);
                    break;
                case BacnetMstpMemoryElement.TimerReset:
                    // A reset ignores the written value and zeroes the count. Codes not listed in
                    // this switch are ignored silently, unlike the multi-state value, which
                    // throws.
                    Value.Value = 0;
                    break;
            }
        }
    }
    #endregion

    #region [Multi State Value]
    [MstpResourceCharacteristics("MultiStateValue")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MemoryElementSupport(BacnetMstpMemoryElement.MultiStateValue, BacnetMstpMemoryElement.MultiStateValueEventState,
        BacnetMstpMemoryElement.MultiStateValueFlag, BacnetMstpMemoryElement.MultistateValueForceCov, BacnetMstpMemoryElement.MultiStateValuePriorityOverride,
        BacnetMstpMemoryElement.MultiStateValueReliability, BacnetMstpMemoryElement.MultistateUpdateReceived)]
    public class MstpMultiStateValueResource : BaseBacnetMultiStateValueResource
    {
        protected override int MemoryElementResourceValue
        {
            get
            {
                return 8;
            }
        }

        protected override BitString<StatusFlags> StatusFlags
        {
            get { return StandardObject.StatusFlags; }
        }

        public MstpMultiStateValueResource(ResourceManager manager) : base(manager)
        {
        }

        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.MultiStateValue:
                    // Uses the priority array's effective value, and when no priority slot holds a
                    // value (null) it falls back to the relinquish default.
                    return Convert.ToSingle(StandardObject.PriorityArray.GetEffectiveValue() ?? StandardObject.RelinquishDefault);
                case BacnetMstpMemoryElement.MultiStateValueEventState:
                    return (int)StandardObject.EventState;
                case BacnetMstpMemoryElement.MultiStateValueFlag:
                    // The status flags are packed into an integer bit mask, which is then returned
                    // as a float.
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue(StandardObject.StatusFlags));
                case BacnetMstpMemoryElement.MultistateValueForceCov:
                    return Convert.ToSingle(ForceCov.Value);
                case BacnetMstpMemoryElement.MultiStateValuePriorityOverride:
                    // Returns the priority of the slot currently in effect, not the value held in
                    // it.
                    return StandardObject.PriorityArray.GetEffectivePriority();
                case BacnetMstpMemoryElement.MultiStateValueReliability:
                    return (int)StandardObject.Reliability;
                case BacnetMstpMemoryElement.MultistateUpdateReceived:
                    return GetUpdateReceived();
                default:
                    return float.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                // A NaN becomes a null value. Any other float is truncated to UInt32, so 3.7
                // writes 3. Every such write uses array index -1 and priority 14.
                case BacnetMstpMemoryElement.MultiStateValue:
                    // Handle write property using stack, this is to force out of service, write operation priority check/log, ...
                    WriteProperty(PropertyIdentifier.PresentValue, -1, 14, float.IsNaN(value) ? null : (object)(UInt32)value);
                    break;
                case BacnetMstpMemoryElement.MultiStateValueEventState:
                    // The float is cast to the enum with no range check, so 2.6 becomes state 2.
                    StandardObject.EventState = (EventState)value;
                    break;
                case BacnetMstpMemoryElement.MultiStateValueFlag:
                    // The status flags and the effective priority can be read but not written, so
                    // writing either throws.
                    throw new NotSupportedException($"{this.GetType().Name}::WriteMemoryElementValue::{BacnetMstpMemoryElement.MultiStateValueFlag}::the MemoryElement {memoryElementType} not supported.");
                case BacnetMstpMemoryElement.MultistateValueForceCov:
                    ForceCov.Value = Convert.ToBoolean(value);
                    break;
                case BacnetMstpMemoryElement.MultiStateValuePriorityOverride:
                    throw new NotSupportedException($"{this.GetType().Name}::WriteMemoryElementValue::{BacnetMstpMemoryElement.MultiStateValuePriorityOverride}::the MemoryElement {memoryElementType} not supported.");
                case BacnetMstpMemoryElement.MultiStateValueReliability:
                    StandardObject.Reliability = (Reliability)value;
                    break;
                case BacnetMstpMemoryElement.MultistateUpdateReceived:
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                default:
                    // Unknown codes throw here, while the timer resource ignores them.
                    throw new NotSupportedException($"{this.GetType().Name}::WriteMemoryElementValue::default::the MemoryElement {memoryElementType} not supported.");
            }
        }

        protected override IAlarm CreateAlarmObject()
        {
            // AlarmValues is copied with ToList when the alarm is created, so the alarm keeps the
            // values present at that moment. Detection enable, fault values and the time delay
            // (cast to int) are also passed in, with the emulator's TimeService.
            return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm(StandardObject.EventDetectionEnable, StandardObject.AlarmValues.ToList(), StandardObject.FaultValues, (int)StandardObject.TimeDelay, 0,
                    Manager.Emulator.GetService<TimeService>());
        }
    }
    #endregion
}
