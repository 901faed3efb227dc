/*
 * Provides the IP emulator's hardware input resource, which adds a ReverseAction option to the
 * shared IP input behaviour. ReverseAction is created in InitializeProperties and filled from
 * Configuration/Options in UpdateConfiguration. Reads of the main value can invert a binary
 * input's state. Writes handle the two reset elements and alarm inhibit, and pass everything else
 * to the base input resource.
 */
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;
using System;

namespace Braretix.Emulator.Device.Configuration.IP.IO
{
  /// <summary>
  /// Represents a Hardware Input Emulator Resource
  /// </summary>
  [MemoryElementSupport(
    IPMemoryElement.HardwareInput,
    IPMemoryElement.HardwareInputFlag,
    IPMemoryElement.HardwareInputEventState,
    IPMemoryElement.HardwareInputReliability,
    IPMemoryElement.HardwareInputUpdateReceived,
    IPMemoryElement.HardwareInputValueTriggerBroadcast,
    IPMemoryElement.HardwareInputChangeOfStateCount,
    IPMemoryElement.HardwareInputAlarmValue,
    IPMemoryElement.HardwareInputForceCov,
    IPMemoryElement.HardwareInputElapsedActiveTime,
    IPMemoryElement.HardwareInputResetChangeOfStateCount,
    IPMemoryElement.HardwareInputResetElapsedActiveTime,
    IPMemoryElement.HardwareInputAlarmInhibit
   )]
  [IPResourceCharacteristics("HardwareInput")]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  public class IPHardwareInputResource : IPInputResource
  {

    /// <summary>
    /// Represents the <see cref="ReverseAction"/> property
    /// </summary>
    public GenericProperty<bool> ReverseAction { get; private set; }

    public IPHardwareInputResource(ResourceManager manager) : base(manager)
    {
    }

    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      IPMemoryElement memoryElement = (IPMemoryElement)memoryElementType;
      switch (memoryElement)
      {
        case IPMemoryElement.HardwareInputResetChangeOfStateCount:
          // The float is converted with Convert.ToBoolean, so 0 means false and any other value
          // means true. The same applies to the elapsed-time reset and to alarm inhibit.
          this.ResetChangeOfStateCount(Convert.ToBoolean(value));
          break;

        case IPMemoryElement.HardwareInputResetElapsedActiveTime:
          this.ResetElapsedActiveTime(Convert.ToBoolean(value));
          break;

        case IPMemoryElement.HardwareInputAlarmInhibit:
          //Binding the alarm inhibit with the alarm inhibit input
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;
        default:
          // Value, flag, reliability and the remaining hardware-input elements are handled by the
          // base resource.
          base.WriteMemoryElementValue(memoryElementType, value);
          break;
      }
    }

    protected override void InitializeProperties()
    {
      base.InitializeProperties();
      // Base properties are set up first. ReverseAction is created only here, and
      // UpdateConfiguration dereferences it, so this must run before configuration is applied.
      AddProperty(ReverseAction = new GenericProperty<bool>(this, PropertyConstants.ReverseAction));
    }

    protected override void UpdateConfiguration(XDocument document)
    {
      base.UpdateConfiguration(document);
      // A missing Options or ReverseAction element gives a null string, which Convert.ToBoolean
      // maps to false, so reverse action is off by default.
      ReverseAction.Value = Convert.ToBoolean(document.Root.Element("Configuration")?.Element("Options")?.Element("ReverseAction")?.Value);
    }

    public override float ReadMemoryElementValue(int memoryElementType)
    {
      // Only the main value of an in-service BinaryInput gets special handling. Every other case
      // returns the base value unchanged.
      if (memoryElementType == (int)IPMemoryElement.HardwareInput)
      {
        if (this.InService)
        {
          //Special case for BI, since AppMicroEngine reads the present value from Digital_Signal, instead of from present_value property.
          if (this.StandardObject is BinaryInput)
          {
            bool presentValue = Convert.ToBoolean(base.ReadMemoryElementValue(memoryElementType));
            // Inverts the state when ReverseAction is on. For example, a base value of 1 with
            // ReverseAction true gives presentValue true, then !true, and returns 0f.
            return this.ReverseAction.Value ? Convert.ToSingle(!presentValue) : Convert.ToSingle(presentValue);
          }
        }
      }
      return base.ReadMemoryElementValue(memoryElementType);
    }
  }
}
