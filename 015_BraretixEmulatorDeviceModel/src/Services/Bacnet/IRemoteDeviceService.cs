using System.Collections.Generic;

namespace Braretix.Emulator.Device.Model.Services.Bacnet
{
    /// <summary>
    /// Remote BACnet/IP devices service: the devices the emulated controller sees on its BACnet/IP
    /// network, kept in a device cache that discovery jobs fill
    /// </summary>
    public interface IRemoteDeviceService
    {
        /// <summary>
        /// Starts a devices discovery job
        /// </summary>
        /// <param name="parameters">The discovery parameters</param>
        /// <returns>The job id</returns>
        string StartDevicesDiscovery(RemoteDeviceDiscovery parameters);

        /// <summary>
        /// Gets the devices of the device cache
        /// </summary>
        IList<RemoteDevice> GetDevices();

        /// <summary>
        /// Starts a job reading the objects of a known device
        /// </summary>
        /// <param name="deviceInstance">The device instance</param>
        /// <param name="forceUpdate">Read the objects again when they are already known</param>
        /// <returns>The job id, or null when the device is not known</returns>
        string StartObjectsDiscovery(int deviceInstance, bool forceUpdate);

        /// <summary>
        /// Gets a known device, or null
        /// </summary>
        RemoteDevice GetDevice(int deviceInstance);
    }

    /// <summary>
    /// Parameters of a devices discovery
    /// </summary>
    public class RemoteDeviceDiscovery
    {
        /// <summary>
        /// Empty the device cache before discovering
        /// </summary>
        public bool ClearCache { get; set; }

        /// <summary>
        /// Lowest device instance looked for
        /// </summary>
        public int DeviceInstanceRangeLowLimit { get; set; } = 0;

        /// <summary>
        /// Highest device instance looked for
        /// </summary>
        public int DeviceInstanceRangeHighLimit { get; set; } = 4194302;

        /// <summary>
        /// BACnet network looked at: 0 the local network, 65535 all networks
        /// </summary>
        public int NetworkAddress { get; set; } = 65535;

        /// <summary>
        /// Time given to the devices to answer, in milliseconds
        /// </summary>
        public int Timeout { get; set; } = 10000;
    }

    /// <summary>
    /// A remote BACnet device
    /// </summary>
    public class RemoteDevice
    {
        public string Name { get; set; }
        public int InstanceNumber { get; set; }
        public int NetworkNumber { get; set; }
        public string IpAddress { get; set; }
        public string IpPort { get; set; }
        public string Description { get; set; }
        public string Location { get; set; }
        public string ModelType { get; set; }
        public string ModelName { get; set; }

        /// <summary>
        /// The objects read from the device; empty until an objects discovery has read them
        /// </summary>
        public List<RemoteObject> Objects { get; set; } = new List<RemoteObject>();
    }

    /// <summary>
    /// An object of a remote BACnet device
    /// </summary>
    public class RemoteObject
    {
        public string ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public string ObjectName { get; set; }
        public string Description { get; set; }
    }
}
