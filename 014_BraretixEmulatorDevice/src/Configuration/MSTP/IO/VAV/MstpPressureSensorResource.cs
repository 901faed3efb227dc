/*
 * Exposes a differential pressure sensor input through the MSTP memory element interface. The
 * pressure value is read from the base hardware input element and written as a present-value
 * command at the control engine's default priority. The zero calibration is read from the base's
 * hardware output alarm value element.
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
    [MemoryElementSupport(BacnetMstpMemoryElement.DiffPressureValue,
        BacnetMstpMemoryElement.DiffPressureZeroCalib)]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("PressureSensor")]
    public class MstpPressureSensorResource : BaseBacnetInputResource
    {
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.DiffPressureValue;

        public MstpPressureSensorResource(ResourceManager manager) : base( manager )
        {
        }

        public override float ReadMemoryElementValue( int memoryElementType )
        {
            switch((BacnetMstpMemoryElement)memoryElementType )
            {
                case BacnetMstpMemoryElement.DiffPressureValue:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInput);
                // Zero calibration is only readable; writing it falls to the default case and
                // throws.
                case BacnetMstpMemoryElement.DiffPressureZeroCalib:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputAlarmValue);
                default:
                    return float.NaN;
            }
        }

        public override void WriteMemoryElementValue( int memoryElementType, float value )
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                // Sensor id writes are accepted and dropped, and reads of that id return NaN.
                case BacnetMstpMemoryElement.DiffPressureSensorId:
                    break;
                case BacnetMstpMemoryElement.DiffPressureValue:
                    // Uses the control engine's default priority array index and writes the value
                    // to the present value at index -1.
                    var priority = (Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex;
                    WriteProperty(PropertyIdentifier.PresentValue, -1, priority, value);
                    break;
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }
    }
}
