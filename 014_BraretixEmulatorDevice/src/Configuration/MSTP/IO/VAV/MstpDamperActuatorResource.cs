/*
 * Exposes an internal damper actuator through the MSTP memory element interface, on top of the
 * base output resource. The damper position is read through the hardware output element and
 * written as a present-value command at the control engine's default priority. Speed is read from
 * the hardware alarm value element.
 */
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using System;
using Braretix.Emulator.Device.Configuration.Common.IO;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO.VAV
{
    [MemoryElementSupport(BacnetMstpMemoryElement.InternalActuatorDamperPosition,
        BacnetMstpMemoryElement.InternalActuatorDirection,
        BacnetMstpMemoryElement.InternalActuatorGetClose,
        BacnetMstpMemoryElement.InternalActuatorGetOpen,
        BacnetMstpMemoryElement.InternalActuatorPriorityOverride,
        BacnetMstpMemoryElement.InternalActuatorSpeed)]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("DamperActuator")]
    public class MstpDamperActuatorResource : BaseBacnetOutputResource
    {
        /// <summary>
        /// Names the damper position as this resource's value element.
        /// </summary>
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.InternalActuatorDamperPosition;

        public MstpDamperActuatorResource(ResourceManager manager) : base( manager )
        {
        }

        /// <summary>
        /// Only position and speed are readable; direction, get-open, get-close and priority
        /// override return NaN.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.InternalActuatorDamperPosition:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutput);
                case BacnetMstpMemoryElement.InternalActuatorSpeed:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputAlarmValue);
                default:
                    return     float.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.InternalActuatorDamperPosition:
                    // The priority comes from the emulator's control engine service viewed as an
                    // IBacnetControlEngine, and the value is written to the present value at index
                    // -1.
                    var priority = (Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex;
                    WriteProperty(PropertyIdentifier.PresentValue, -1, priority, value);
                    break;
                // Open and close requests are accepted and ignored.
                case BacnetMstpMemoryElement.InternalActuatorGetClose:
                case BacnetMstpMemoryElement.InternalActuatorGetOpen:
                    break;
                // Direction, speed and priority override writes throw, as does any unlisted id.
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }
    }
}
