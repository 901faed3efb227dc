/*
 * Presents a communicated sensor input through the MSTP memory element interface by mapping its
 * sensor-input elements onto the hardware-input elements that the base input resource handles.
 * Reads of the value, flag and reliability return fixed values, while reads of the event state and
 * update-received are passed to the base. Writes to four of the elements are forwarded to the
 * matching hardware elements, and any other id is rejected with an exception.
 */
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Shared.Properties;
using System;
using Braretix.Emulator.Device;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    [MemoryElementSupport(BacnetMstpMemoryElement.SensorInput, BacnetMstpMemoryElement.SensorInputFlag,
        BacnetMstpMemoryElement.SensorInputEventState, BacnetMstpMemoryElement.SensorInputReliability,
        BacnetMstpMemoryElement.SensorInputUpdateReceived)]
    [MstpResourceCharacteristics("ComSensorInput")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpComSensorInputResource : BaseBacnetInputResource
    {
        /// <summary>
        /// Reports SensorInput as the value element for this resource type.
        /// </summary>
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.SensorInput;

        public MstpComSensorInputResource(ResourceManager manager) : base(manager)
        {
        }

        /// <summary>
        /// Each supported case either returns a constant or asks the base with the equivalent
        /// hardware-input id. Unknown ids yield NaN rather than an exception.
        /// </summary>
        public override float ReadMemoryElementValue( int memoryElementType )
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                // Yields 0 whenever the underlying object is a binary input and NaN otherwise,
                // whatever value it actually holds.
                case BacnetMstpMemoryElement.SensorInput:
                    // Fixed mapping
                    return AsBinaryInput != null ? 0 : float.NaN;
                case BacnetMstpMemoryElement.SensorInputFlag:
                    // Fixed mapping
                    return (int)BacnetMstpResourceFlags.NotOverridden;
                case BacnetMstpMemoryElement.SensorInputEventState:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputEventState);
                case BacnetMstpMemoryElement.SensorInputReliability:
                    // Fixed mapping
                    return (int)BacnetReliability.Weakparameter;
                case BacnetMstpMemoryElement.SensorInputUpdateReceived:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputUpdateReceived);
                default:
                    return float.NaN;
            }
        }

        /// <summary>
        /// Only four elements are translated to their hardware counterparts. SensorInputFlag has no
        /// case here, so writing it throws like any other unsupported id.
        /// </summary>
        public override void WriteMemoryElementValue( int memoryElementType, float value )
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.SensorInput:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInput, value);
                    break; 
                case BacnetMstpMemoryElement.SensorInputEventState:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputEventState, value);
                    break;
                case BacnetMstpMemoryElement.SensorInputReliability:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputReliability, value);
                    break;
                case BacnetMstpMemoryElement.SensorInputUpdateReceived:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputUpdateReceived, value);
                    break;
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }
    }
}
