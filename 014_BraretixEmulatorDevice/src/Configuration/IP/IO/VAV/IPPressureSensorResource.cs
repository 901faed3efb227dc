using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Network.Data.Bacnet;
using System;

namespace Braretix.Emulator.Device.Configuration.IP.IO.VAV
{
  /// <summary>
  /// Represents the PressureSensor resource
  /// </summary>
  [MemoryElementSupport(IPMemoryElement.DiffPressureValue, IPMemoryElement.DiffPressureAlarmInhibit, IPMemoryElement.DiffPressureZeroCalib)]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  [IPResourceCharacteristics("PressureSensor")]
  public class IPPressureSensorResource : IPInputResource
  {
    /// <summary>
    /// DiffPressureValue is this resource's own value element.
    /// </summary>
    protected override int MemoryElementResourceValue => (int)IPMemoryElement.DiffPressureValue;
    public IPPressureSensorResource(ResourceManager manager) : base(manager)
    {
    }

    /// <summary>
    /// Pressure is read from the hardware-input element; elements not listed read as NaN.
    /// </summary>
    public override float ReadMemoryElementValue(int memoryElementType)
    {
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.DiffPressureValue:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInput);
        case IPMemoryElement.DiffPressureZeroCalib:
          // Zero calibration is served from the hardware-input change-of-state count element.
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputChangeOfStateCount);
        default:
          return float.NaN;
      }
    }

    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.DiffPressureValue:
          //Memory elements will attempt to synchronize the resource value with the one in device
          //so we need to write to the emulated properties, not the properties from the resource
          int index = ((this.Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex);
          this.WriteProperty(PropertyIdentifier.PresentValue, -1, index, value);
          break;
        case IPMemoryElement.DiffPressureZeroCalib:
          // Zero calibration is accepted and ignored so writes to it do not throw.
          break;
        case IPMemoryElement.DiffPressureAlarmInhibit:
          //Binding the alarm inhibit with the alarm inhibit input
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;
        default:
          // Unmapped elements are rejected so a wrong binding fails loudly.
          throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
      }
    }
  }
}
