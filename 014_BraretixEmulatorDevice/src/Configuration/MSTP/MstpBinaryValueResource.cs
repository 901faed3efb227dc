/*
 * Exposes a BACnet binary value object to the MSTP emulator as float memory elements, following
 * the analog value resource but using BinaryPV values. Reads come from StandardObject and from the
 * base class's force-COV and update-received holders. The present value is written into priority
 * array slot 14 and read back as the array's effective value, with the relinquish default as a
 * fallback. Only NaN, 0 and 1 are accepted as present values. Flags and priority override reject
 * writes, unknown elements throw on write and read as NaN, and CreateAlarmObject builds a binary
 * alarm from the alarm value and time delay.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Network.Data.Bacnet;
using System;
using Braretix.Emulator.Device.Bacnet.Alarm;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.Model;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;

namespace Braretix.Emulator.Device.Configuration.MSTP
{
    [MemoryElementSupport(BacnetMstpMemoryElement.BinaryValue, BacnetMstpMemoryElement.BinaryValueAlarmValue, BacnetMstpMemoryElement.BinaryValueEventState,
                          BacnetMstpMemoryElement.BinaryValueFlag, BacnetMstpMemoryElement.BinaryValueForceCov, BacnetMstpMemoryElement.BinaryValuePriorityOverride,
                          BacnetMstpMemoryElement.BinaryValueReliability, BacnetMstpMemoryElement.BinaryUpdateReceived)]
    [MstpResourceCharacteristics("BinaryValue")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpBinaryValueResource : BaseBacnetBinaryValueResource
    {
        protected override int MemoryElementResourceValue
        {
            get
            {
                return (int)BacnetMstpObject.BinaryValue;
            }
        }

        protected override BitString<StatusFlags> StatusFlags
        {
            get
            {
                return StandardObject.StatusFlags;
            }
        }

        public MstpBinaryValueResource(ResourceManager manager) : base(manager)
        {
        }

        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.BinaryValue:
                    // The BinaryPV result is converted to its numeric value; when there is neither
                    // an effective value nor a relinquish default, Convert.ToSingle(null) gives 0.
                    return Convert.ToSingle(StandardObject?.PriorityArray?.GetEffectiveValue() ?? StandardObject?.RelinquishDefault);
                case BacnetMstpMemoryElement.BinaryValueAlarmValue:
                    // The alarm value enum is returned as its number, or as 0 when StandardObject
                    // is null.
                    return Convert.ToSingle(StandardObject?.AlarmValue);
                case BacnetMstpMemoryElement.BinaryValueEventState:
                    return (int)(StandardObject?.EventState ?? Network.Data.Bacnet.EventState.Normal);
                case BacnetMstpMemoryElement.BinaryValueFlag:
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue(StandardObject?.StatusFlags));
                case BacnetMstpMemoryElement.BinaryValueForceCov:
                    return Convert.ToSingle(ForceCov.Value);
                case BacnetMstpMemoryElement.BinaryValuePriorityOverride:
                    // NaN when there is no object or no priority array.
                    return StandardObject?.PriorityArray?.GetEffectivePriority(0) ?? float.NaN;
                case BacnetMstpMemoryElement.BinaryValueReliability:
                    return (int)(StandardObject?.Reliability ?? Network.Data.Bacnet.Reliability.NoFaultDetected);
                case BacnetMstpMemoryElement.BinaryUpdateReceived:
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
                case BacnetMstpMemoryElement.BinaryValue:
                    // Only NaN, 0 and 1 are applied; any other number, such as 0.5 or 2, returns
                    // without writing or reporting anything.
                    if (float.IsNaN(value) || value == 0 || value == 1)
                    {
                        // NaN goes to slot 14 as null; otherwise the 0 or 1 is cast to BinaryPV.
                        WriteProperty(PropertyIdentifier.PriorityArray, -1, 14, float.IsNaN(value) ? (object)null : (BinaryPV)(int)value);
                    }
                    return;
                case BacnetMstpMemoryElement.BinaryValueAlarmValue:
                    // There is no range check here: the float is truncated to int and cast, so 2.6
                    // stores BinaryPV code 2.
                    StandardObject.AlarmValue = (BinaryPV)(int)value;
                    return;
                case BacnetMstpMemoryElement.BinaryValueEventState:
                    StandardObject.EventState = (EventState)value;
                    return;
                case BacnetMstpMemoryElement.BinaryValueFlag:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::BinaryValueFlag::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
                case BacnetMstpMemoryElement.BinaryValueForceCov:
                    // Nonzero values, NaN included, set the flag; 0 clears it.
                    ForceCov.Value = Convert.ToBoolean(value);
                    return;
                case BacnetMstpMemoryElement.BinaryValuePriorityOverride:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::BinaryValuePriorityOverride::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
                case BacnetMstpMemoryElement.BinaryValueReliability:
                    StandardObject.Reliability = (Network.Data.Bacnet.Reliability)(int)value;
                    return;
                case BacnetMstpMemoryElement.BinaryUpdateReceived:
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    return;
                default:
                    // Unknown elements throw here, whereas reads of them return NaN.
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }

        /// <summary>
        /// The binary alarm is configured from the event detection setting, the alarm value and the
        /// time delay cast to int, and it is timed by the emulator's time service.
        /// </summary>
        protected override IAlarm CreateAlarmObject()
        {
            return
                new Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm(StandardObject.EventDetectionEnable,
                                      StandardObject.AlarmValue,
                                      (int)StandardObject.TimeDelay,
                                      0,
                                      Manager.Emulator.GetService<TimeService>());
        }
    }
}
