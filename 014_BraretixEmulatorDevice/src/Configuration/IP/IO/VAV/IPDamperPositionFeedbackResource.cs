using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;
using System;

namespace Braretix.Emulator.Device.Configuration.IP.IO.VAV
{
  /// <summary>
  /// Represents a Damper Position Feedback resource
  /// </summary>
  [MemoryElementSupport(IPMemoryElement.Value)]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  [IPResourceCharacteristics("DamperPositionFeedback")]
  public class IPDamperPositionFeedbackResource : IPInputResource
  {
    /// <summary>
    /// The generic Value element is this resource's only element.
    /// </summary>
    protected override int MemoryElementResourceValue => (int)IPMemoryElement.Value;

    public IPDamperPositionFeedbackResource(ResourceManager manager) : base(manager)
    {
    }

    /// <summary>
    /// Value is served from the hardware-input element; all else reads as NaN.
    /// </summary>
    public override float ReadMemoryElementValue(int memoryElementType)
    {
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.Value:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInput);
        default:
          return float.NaN;
      }
    }

    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.Value:
          //Memory elements will attempt to synchronize the resource value with the one in device
          //so we need to write to the emulated properties, not the properties from the resource
          int index = ((this.Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex);
          this.WriteProperty(PropertyIdentifier.PresentValue, -1, index, value);
          break;
        default:
          // Only Value is writable; anything else throws.
          throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
      }
    }
  }
}
