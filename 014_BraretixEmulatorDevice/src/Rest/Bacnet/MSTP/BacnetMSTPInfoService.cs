/*
 * Binds the BACnet info service to MS/TP devices by supplying the BACnet device template manager
 * in place of the IP one.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Rest.Bacnet.IP;
using Braretix.Gpl.Model.Platforms.Bacnet;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;

namespace Braretix.Emulator.Device.Rest.Bacnet.MSTP
{
	public class BacnetMSTPInfoService : BacnetInfoService
    {
        /// <summary>
        /// Each read returns the shared BacnetDeviceTemplateManager.Instance; nothing is cached
        /// here.
        /// </summary>
        public override DeviceTemplateManager DeviceTemplateManager { get { return BacnetDeviceTemplateManager.Instance; } }

        /// <summary>
        /// Adds no setup: the emulator and modelType go unchanged to the base constructor.
        /// </summary>
        public BacnetMSTPInfoService(DeviceEmulator emulator, string modelType)
			: base(emulator, modelType)
		{
		}
    }
}
