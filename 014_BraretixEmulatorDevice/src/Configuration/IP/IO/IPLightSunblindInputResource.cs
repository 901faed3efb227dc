/*
 * Provides the IP emulator's light/sunblind input resource, built on the shared IP input resource.
 * After base configuration it puts the BACnet object into a faulted start state. That means a
 * Fault status flag, CommunicationFailure reliability, and a present value and default of 1 in the
 * type that fits the object. Reads and writes of its own memory elements are renamed to the base's
 * hardware-input elements. Elements it does not handle read as NaN and throw on write.
 */
using System;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Properties;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using System.Xml.Linq;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using NLog;

namespace Braretix.Emulator.Device.Configuration.IP.IO
{
  /// <summary>
  /// Represents a LightSunblindInput resource
  /// </summary>
  [MemoryElementSupport(
    IPMemoryElement.LightSunblindInput,
    IPMemoryElement.LightSunblindInputAlarmInhibit,
    IPMemoryElement.LightSunblindInputEventState,
    IPMemoryElement.LightSunblindInputFlag,
    IPMemoryElement.LightSunblindInputReliability,
    IPMemoryElement.LightSunblindInputTriggerBroadcast,
    IPMemoryElement.LightSunblindInputUpdateReceived
    )]
  [IPResourceCharacteristics("LightSunblindInput")]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  public class IPLightSunblindInputResource : IPInputResource
  {
    /// <summary>
    /// Tells the base class that LightSunblindInput is this resource's own value element.
    /// </summary>
    protected override int MemoryElementResourceValue => (int)IPMemoryElement.LightSunblindInput;

    #region Constructor
    /// <summary>
    /// Instanciate a new <see cref="IPLightSunblindInputResource"/>
    /// </summary>
    /// <param name="manager"><see cref="ResourceManager"/></param>
    public IPLightSunblindInputResource(ResourceManager manager)
        : base(manager)
    {
    }
    #endregion

    protected override void UpdateConfiguration(XDocument document)
    {
      // Base configuration runs first, so the faulted start state below overrides whatever it set.
      base.UpdateConfiguration(document);

      // Adds the Fault flag on every configuration, whatever the object type.
      this.StatusFlags.Add(Network.Data.Bacnet.StatusFlags.Fault);
      // Used as the default when the object is none of the three types below. Each branch replaces
      // it with a 1 in that object's own value type.
      Default.Value = (int)1;

      //PresentValue
      if (StandardObject is Network.Data.Bacnet.AnalogInput)
      {
        var analogInput = AsAnalogInput as Network.Data.Bacnet.AnalogInput;
        analogInput.PresentValue = Convert.ToSingle(1);
        analogInput.Reliability = Network.Data.Bacnet.Reliability.CommunicationFailure;
        // Analog objects get the single-precision value 1.
        Default.Value = Convert.ToSingle(1);
      }
      else if (StandardObject is Network.Data.Bacnet.BinaryInput)
      {
        var binaryInput = AsBinaryInput as Network.Data.Bacnet.BinaryInput;
        binaryInput.Reliability = Network.Data.Bacnet.Reliability.CommunicationFailure;
        binaryInput.PresentValue = BinaryPV.Active;
        // Binary objects use Active as their value of 1.
        Default.Value = BinaryPV.Active;
      }
      else if (StandardObject is Network.Data.Bacnet.MultiStateInput)
      {
        var multiStateInput = AsMultiStateInput as Network.Data.Bacnet.MultiStateInput;
        multiStateInput.Reliability = Network.Data.Bacnet.Reliability.CommunicationFailure;
        multiStateInput.PresentValue = System.Convert.ToUInt32(1);
        // Multistate objects get the value 1 as an unsigned 32-bit integer.
        Default.Value = System.Convert.ToUInt32(1);
      }
    }

    #region IMemoryElementReadableResource Implementation

    /// <summary>
    /// Get a MemoryElement value of the <see cref="IPLightSunblindInputResource"/>
    /// </summary>
    /// <param name="memoryElementType">The Memory Element Type of the resource</param>
    public override float ReadMemoryElementValue(int memoryElementType)
    {
      // LightSunblindInputAlarmInhibit has no read case, so reading it returns NaN.
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.LightSunblindInput:
          // Reads are passed to the hardware-input element that matches each light/sunblind
          // element.
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInput);

        case IPMemoryElement.LightSunblindInputReliability:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputReliability);

        case IPMemoryElement.LightSunblindInputFlag:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputFlag);

        case IPMemoryElement.LightSunblindInputEventState:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputEventState);

        case IPMemoryElement.LightSunblindInputTriggerBroadcast:
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputValueTriggerBroadcast);

        case IPMemoryElement.LightSunblindInputUpdateReceived:
          return base.ReadMemoryElementValue((int)IPMemoryElement.UpdateReceived);

        default:
          // Any element that is not listed here, including one this resource supports, reads as
          // NaN rather than throwing.
          return float.NaN;
      }
    }
    #endregion

    #region IMemoryElementWritableResource Implementation
    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      // LightSunblindInputEventState has no write case, so writing it reaches the default and
      // throws.
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.LightSunblindInput:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInput, value);
          break;

        case IPMemoryElement.LightSunblindInputFlag:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInputFlag, value);
          break;

        case IPMemoryElement.LightSunblindInputReliability:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInputReliability, value);
          break;

        case IPMemoryElement.LightSunblindInputTriggerBroadcast:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInputValueTriggerBroadcast, value);
          break;

        case IPMemoryElement.LightSunblindInputUpdateReceived:
          base.WriteMemoryElementValue((int)IPMemoryElement.UpdateReceived, value);
          break;

        case IPMemoryElement.UpdateReceived:
          // The plain UpdateReceived element sets the property directly, without going through the
          // base, with 0 as false and nonzero as true.
          UpdateReceived.Value = Convert.ToBoolean(value);
          break;
        case IPMemoryElement.LightSunblindInputAlarmInhibit:
          //Binding the alarm inhibit with the alarm inhibit input
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;

        default:
          // Unhandled elements throw, so a wrong binding shows up straight away instead of being
          // ignored silently.
          throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
      }
    }
    #endregion
  }
}
