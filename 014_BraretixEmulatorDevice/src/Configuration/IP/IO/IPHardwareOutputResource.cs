/*
 * Provides the IP emulator's hardware output resource, built on the shared IP output resource. It
 * declares the hardware-output memory elements it supports and handles only three writes itself:
 * resetting the change-of-state count, resetting elapsed active time, and alarm inhibit. Every
 * other write and every read goes to IPOutputResource and the layers beneath it.
 */
using System;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;

namespace Braretix.Emulator.Device.Configuration.IP.IO
{
  [MemoryElementSupport
    (
    IPMemoryElement.HardwareOutput,
    IPMemoryElement.HardwareOutputFlag,
    IPMemoryElement.HardwareOutputEventState,
    IPMemoryElement.HardwareOutputReliability,
    IPMemoryElement.HardwareOutputOnFor,
    IPMemoryElement.HardwareOutputTimeLeft,
    IPMemoryElement.HardwareOutputValueTriggerBroadcast,
    IPMemoryElement.HardwareOutputChangeOfStateCount,
    IPMemoryElement.HardwareOutputElapsedActiveTime,
    IPMemoryElement.HardwareOutputResetChangeOfStateCount,
    IPMemoryElement.HardwareOutputResetElapsedActiveTime,
    IPMemoryElement.HardwareOutputPriorityOverride,
    IPMemoryElement.HardwareOutputForceCov,
    IPMemoryElement.HardwareOutputOverrideValue, //new IP device
    IPMemoryElement.OutputUpdateReceived, //new IP device
    IPMemoryElement.HardwareOutputOverrideSwitch, //new IP device
    IPMemoryElement.HardwareOutputEffectiveValue, //new IP device
    IPMemoryElement.HardwareOutputAlarmValue,
    IPMemoryElement.HardwareOutputAlarmInhibit
    )]
  [IPResourceCharacteristics("HardwareOutput")]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  public class IPHardwareOutputResource : IPOutputResource
  {
    public IPHardwareOutputResource(ResourceManager manager) : base(manager)
    {
    }

    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      // The int is cast straight to the enum, so values with no named member simply fall into the
      // default case.
      IPMemoryElement memoryElement = (IPMemoryElement)memoryElementType;
      switch (memoryElement)
      {
        case IPMemoryElement.HardwareOutputResetChangeOfStateCount:
          // A value of 0 is passed as false and any nonzero value as true.
          this.ResetChangeOfStateCount(Convert.ToBoolean(value));
          break;

        case IPMemoryElement.HardwareOutputResetElapsedActiveTime:
          // Converted the same way as the count reset: 0 becomes false and anything else becomes
          // true.
          this.ResetElapsedActiveTime(Convert.ToBoolean(value));
          break;

        case IPMemoryElement.HardwareOutputAlarmInhibit:
          //Binding the alarm inhibit with the alarm inhibit input
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;
        default:
          // Value, override, priority and other output elements are handled by the base output
          // resource.
          base.WriteMemoryElementValue(memoryElementType, value);
          break;
      }
    }
  }
}
