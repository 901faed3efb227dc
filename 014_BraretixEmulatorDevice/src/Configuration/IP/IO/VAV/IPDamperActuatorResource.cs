using System;
using System.Linq;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Configuration.IP.IO.VAV
{
  /// <summary>
  /// Represents the Damper Actuator resource
  /// </summary>
  [MemoryElementSupport(IPMemoryElement.InternalActuatorCommandAlarmInhibit, IPMemoryElement.InternalActuatorDamperPosition, IPMemoryElement.InternalActuatorDirection, IPMemoryElement.InternalActuatorGetClose, IPMemoryElement.InternalActuatorGetOpen, IPMemoryElement.InternalActuatorPositionAlarmInhibit, IPMemoryElement.InternalActuatorPriorityOverride, IPMemoryElement.InternalActuatorSpeed)]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  [IPResourceCharacteristics("DamperActuator")]
  public class IPDamperActuatorResource : IPOutputResource
  {
    /// <summary>
    /// Damper position is this resource's own value element.
    /// </summary>
    protected override int MemoryElementResourceValue => (int)IPMemoryElement.InternalActuatorDamperPosition;

    public IPDamperActuatorResource(ResourceManager manager) : base(manager)
    {
    }

    /// <summary>
    /// Only the position and the zero-calibration element have values; everything else reads as
    /// NaN.
    /// </summary>
    public override float ReadMemoryElementValue(int memoryElementType)
    {
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.InternalActuatorDamperPosition:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareOutput);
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
        case IPMemoryElement.InternalActuatorDamperPosition:
          //Memory elements will attempt to synchronize the resource value with the one in device
          //so we need to write to the emulated properties, not the properties from the resource
          int index = ((this.Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex);
          this.WriteProperty(PropertyIdentifier.PresentValue, -1, index, value);
          break;
        case IPMemoryElement.InternalActuatorDamperTypeMsb:
        // These two elements are accepted and ignored so writes to them do not throw.
        case IPMemoryElement.InternalActuatorDamperTypeLsb:
          //we dont do anything with these, since they're just used to identify this resource
          break;
        case IPMemoryElement.InternalActuatorPositionAlarmInhibit:
        case IPMemoryElement.InternalActuatorCommandAlarmInhibit:
          //Binding the alarm inhibit with the alarm inhibit input
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;
        default:
          // Any other element is rejected so a wrong binding fails loudly.
          throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
      }
    }
  }
}
