/*
 * Exposes a damper position feedback input with a single memory element. Reads return the base
 * hardware input value. Writes command the present value at the control engine's default priority
 * instead of going through the base hardware-input element.
 */
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using System;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO.VAV
{
    [MemoryElementSupport(BacnetMstpMemoryElement.DpFeedbackPosition)]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("DamperPositionFeedback")]
    public class MstpDamperPositionFeedbackResource : BaseBacnetInputResource
    {
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.DpFeedbackPosition;

        public MstpDamperPositionFeedbackResource(ResourceManager manager) : base( manager )
        {
        }

        /// <summary>
        /// Any element other than the feedback position reads as NaN.
        /// </summary>
        public override float ReadMemoryElementValue( int memoryElementType )
        {
            switch((BacnetMstpMemoryElement)memoryElementType )
            {
                case BacnetMstpMemoryElement.DpFeedbackPosition :
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInput);
                default:
                    return     float.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.DpFeedbackPosition:
                    // As in the damper actuator, the control engine's default priority array index
                    // is used, and the value goes to the present value at index -1.
                    var priority = (Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex;
                    WriteProperty(PropertyIdentifier.PresentValue, -1, priority, value);
                    break;
                // Every other id throws, so this resource accepts exactly one writable element.
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }
    }
}
