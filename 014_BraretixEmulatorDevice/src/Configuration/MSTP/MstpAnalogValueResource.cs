/*
 * Exposes a BACnet analog value object to the MSTP emulator as float memory elements, reading from
 * and writing to StandardObject and the base class's alarm setpoint, force-COV and update-received
 * holders. The present value is written into the priority array at priority 14 and read back as
 * the effective value of that array. Status flags and priority override can be read but reject
 * writes. Any element outside the switch throws on write but reads as NaN. CreateAlarmObject
 * builds the analog alarm from the object's limit and delay settings, using the emulator's time
 * service.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Network.Data.Bacnet;
using System;
using System.Linq;

using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;

namespace Braretix.Emulator.Device.Configuration.MSTP
{
    [MemoryElementSupport(BacnetMstpMemoryElement.AnalogValue, BacnetMstpMemoryElement.AnalogValueAlarmSetpoint, BacnetMstpMemoryElement.AnalogValueEventstate,
                          BacnetMstpMemoryElement.AnalogValueFlag, BacnetMstpMemoryElement.AnalogValueForceCov, BacnetMstpMemoryElement.AnalogValuePriorityOverride,
                          BacnetMstpMemoryElement.AnalogValueReliability, BacnetMstpMemoryElement.AnalogUpdateReceived)]
    [MstpResourceCharacteristics("AnalogValue")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpAnalogValueResource : BaseBacnetAnalogValueResource
    {
        protected override int MemoryElementResourceValue
        {
            get
            {
                return (int)BacnetMstpObject.AnalogValue;
            }
        }

        protected override BitString<StatusFlags> StatusFlags
        {
            get
            {
                return StandardObject.StatusFlags;
            }
        }

        public MstpAnalogValueResource(ResourceManager manager) : base(manager)
        {
        }

        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.AnalogValue:
                    // Uses the priority array's effective value and falls back to the relinquish
                    // default when that is null; if both are null, Convert.ToSingle(null) yields
                    // 0.
                    return Convert.ToSingle(StandardObject?.PriorityArray?.GetEffectiveValue() ?? StandardObject?.RelinquishDefault);
                case BacnetMstpMemoryElement.AnalogValueAlarmSetpoint:
                    return AlarmSetpoint.Value;
                case BacnetMstpMemoryElement.AnalogValueEventstate:
                    // The event state enum is returned as its integer code, or as Normal when
                    // StandardObject is null.
                    return (int)(StandardObject?.EventState ?? EventState.Normal);
                case BacnetMstpMemoryElement.AnalogValueFlag:
                    // The helper packs the status flags bit string into one integer bitmask, which
                    // is returned as a float.
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue(StandardObject?.StatusFlags));
                case BacnetMstpMemoryElement.AnalogValueForceCov:
                    return Convert.ToSingle(ForceCov.Value);
                case BacnetMstpMemoryElement.AnalogValuePriorityOverride:
                    return StandardObject?.PriorityArray?.GetEffectivePriority(0) ?? float.NaN;
                case BacnetMstpMemoryElement.AnalogValueReliability:
                    return (int)(StandardObject?.Reliability ?? Network.Data.Bacnet.Reliability.NoFaultDetected);
                case BacnetMstpMemoryElement.AnalogUpdateReceived:
                    return GetUpdateReceived();
                default:
                    break;
            }

            return float.NaN;
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.AnalogValue:
                    // Writes slot 14 of the priority array with index -1; NaN is passed as null
                    // rather than as a number.
                    WriteProperty(PropertyIdentifier.PriorityArray, -1, 14, float.IsNaN(value) ? (object)null : value);
                    break;
                case BacnetMstpMemoryElement.AnalogValueAlarmSetpoint:
                    AlarmSetpoint.Value = value;
                    break;
                case BacnetMstpMemoryElement.AnalogValueEventstate:
                    // The float is cast straight to the enum, so a fraction is truncated: 2.7
                    // becomes event state code 2.
                    StandardObject.EventState = (EventState)value;
                    break;
                case BacnetMstpMemoryElement.AnalogValueFlag:
                    // Flags and priority override can be read but not written; both throw
                    // NotSupportedException.
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::AnalogValueFlag::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
                case BacnetMstpMemoryElement.AnalogValueForceCov:
                    ForceCov.Value = Convert.ToBoolean(value);
                    break;
                case BacnetMstpMemoryElement.AnalogValuePriorityOverride:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::AnalogValuePriorityOverride::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
                case BacnetMstpMemoryElement.AnalogValueReliability:
                    // The value is cast through int first, so 3.9 becomes reliability code 3.
                    StandardObject.Reliability = (Network.Data.Bacnet.Reliability)(int)value;
                    break;
                case BacnetMstpMemoryElement.AnalogUpdateReceived:
                    // Any nonzero value, NaN included, sets the flag; only 0 clears it.
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                default:
                    // Unknown elements throw on write, whereas ReadMemoryElementValue returns NaN
                    // for them.
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }

        /// <summary>
        /// High and low limit checking are enabled only when LimitEnable contains the matching
        /// flag, and the time delay is cast to int before it is handed to the alarm.
        /// </summary>
        protected override IAlarm CreateAlarmObject()
        {
            return
                new Braretix.Emulator.Device.Bacnet.Alarm.BacnetAnalogAlarm(StandardObject.EventDetectionEnable,
                                         StandardObject.LimitEnable.Contains(LimitEnable.HighLimitEnable), StandardObject.HighLimit,
                                         StandardObject.LimitEnable.Contains(LimitEnable.LowLimitEnable), StandardObject.LowLimit, StandardObject.Deadband,
                                         (int)StandardObject.TimeDelay,
                                         0,
                                          Manager.Emulator.GetService<TimeService>());
        }
    }
}
