/*
 * Registers the base output resource, unchanged, as the MSTP hardware output.
 */
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Network.Data.Bacnet.Services;
using Braretix.Emulator.Device.Configuration.Common.IO;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    /// <summary>
    /// Every read and write of these hardware output elements, from output value and flag through
    /// override, time left and alarm value, is handled by the inherited base class, because this
    /// type adds no overrides.
    /// </summary>
    [MemoryElementSupport(BacnetMstpMemoryElement.HardwareOutput,
        BacnetMstpMemoryElement.HardwareOutputFlag,
        BacnetMstpMemoryElement.HardwareOutputEventState,
        BacnetMstpMemoryElement.HardwareOutputReliability, 
        BacnetMstpMemoryElement.HardwareOutputOnFor,
        BacnetMstpMemoryElement.HardwareOutputTimeLeft,
        BacnetMstpMemoryElement.HardwareOutputPriorityOverride,
        BacnetMstpMemoryElement.HardwareOutputForceCov, 
        BacnetMstpMemoryElement.HardwareOutputOverrideValue,
        BacnetMstpMemoryElement.OutputUpdateReceived, 
        BacnetMstpMemoryElement.HardwareOutputOverrideSwitch,
        BacnetMstpMemoryElement.HardwareOutputEffectiveValue, 
        BacnetMstpMemoryElement.HardwareOutputAlarmValue)]
    [MstpResourceCharacteristics("HardwareOutput")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpHardwareOutputResource : BaseBacnetOutputResource
    {
        /// <summary>
        /// Passes the manager straight to the base, which does all the setup.
        /// </summary>
        public MstpHardwareOutputResource(ResourceManager manager) : base(manager)
        {
        }
    }
}
