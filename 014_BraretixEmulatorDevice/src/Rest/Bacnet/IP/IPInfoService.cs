/*
 * Binds the BACnet info service to IP devices by supplying the IP device template manager.
 */
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Gpl.Model.Platforms.IP;

namespace Braretix.Emulator.Device.Rest.Bacnet.IP
{
	public class IPInfoService : BacnetInfoService
    {
        /// <summary>
        /// Each read returns the shared IPDeviceTemplateManager.Instance, so the class keeps no
        /// state of its own.
        /// </summary>
        public override DeviceTemplateManager DeviceTemplateManager { get {return IPDeviceTemplateManager.Instance; } }

        public IPInfoService(DeviceEmulator emulator, string modelType) : base(emulator, modelType)
        {
        }
    }
}
