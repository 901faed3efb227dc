using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Emulator.Device.Rest.Jobs;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Network.Data.Bacnet;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Rest.Bacnet
{
    /// <summary>
    /// The remote BACnet/IP devices the emulated controller sees. Its BACnet/IP network is this host:
    /// the other devices emulated here, each keeping its files in its model's folder beside this
    /// device's own. A discovery fills the device cache with those answering in the asked range; an
    /// objects discovery reads a device's objects from the resource files of its configuration.
    /// </summary>
    public class RemoteDeviceService : EmulatorService, IRemoteDeviceService
    {
        /// <summary>
        /// The standard BACnet/IP UDP port (0xBAC0)
        /// </summary>
        private const string BacnetIPPort = "47808";

        /// <summary>
        /// The emulated devices share this host's local BACnet network
        /// </summary>
        private const int LocalNetworkNumber = 0;
        private const int BroadcastNetworkNumber = 65535;

        private readonly Dictionary<int, RemoteDevice> m_DeviceCache = new Dictionary<int, RemoteDevice>();
        private readonly Dictionary<int, string> m_DeviceFolders = new Dictionary<int, string>();

        public RemoteDeviceService(DeviceEmulator emulator) : base(emulator)
        {
        }

        private JobService Jobs => Emulator.GetService<JobService>();

        public string StartDevicesDiscovery(RemoteDeviceDiscovery parameters)
        {
            return Jobs.StartJob("bacnet-device-discovery", (job, token) =>
            {
                if (parameters.ClearCache)
                {
                    lock (m_DeviceCache)
                    {
                        m_DeviceCache.Clear();
                        m_DeviceFolders.Clear();
                    }
                }
                // A specific network other than the local one holds none of the emulated devices.
                if (parameters.NetworkAddress != LocalNetworkNumber && parameters.NetworkAddress != BroadcastNetworkNumber)
                {
                    return;
                }

                var devices = GetEmulatedDevices();
                for (int i = 0; i < devices.Count; i++)
                {
                    token.ThrowIfCancellationRequested();
                    RemoteDevice device = devices[i].Key;
                    if (device.InstanceNumber >= parameters.DeviceInstanceRangeLowLimit && device.InstanceNumber <= parameters.DeviceInstanceRangeHighLimit)
                    {
                        lock (m_DeviceCache)
                        {
                            // Objects already read stay known until the cache is cleared.
                            if (m_DeviceCache.TryGetValue(device.InstanceNumber, out RemoteDevice known))
                            {
                                device.Objects = known.Objects;
                            }
                            m_DeviceCache[device.InstanceNumber] = device;
                            m_DeviceFolders[device.InstanceNumber] = devices[i].Value;
                        }
                    }
                    job.Progress = (i + 1) * 100 / devices.Count;
                }
            }).Id;
        }

        public IList<RemoteDevice> GetDevices()
        {
            lock (m_DeviceCache)
            {
                return m_DeviceCache.Values.OrderBy(device => device.InstanceNumber).ToList();
            }
        }

        public RemoteDevice GetDevice(int deviceInstance)
        {
            lock (m_DeviceCache)
            {
                return m_DeviceCache.TryGetValue(deviceInstance, out RemoteDevice device) ? device : null;
            }
        }

        public string StartObjectsDiscovery(int deviceInstance, bool forceUpdate)
        {
            RemoteDevice device = GetDevice(deviceInstance);
            if (device == null)
            {
                return null;
            }
            string folder;
            lock (m_DeviceCache)
            {
                folder = m_DeviceFolders[deviceInstance];
            }
            return Jobs.StartJob("bacnet-object-discovery", (job, token) =>
            {
                if (forceUpdate || device.Objects.Count == 0)
                {
                    device.Objects = ReadObjects(device, folder);
                }
            }).Id;
        }

        /// <summary>
        /// The devices emulated on this host besides this one: the folders of the models this
        /// emulator knows, beside its own files folder (as BacnetDeviceEmulator names them)
        /// </summary>
        private List<KeyValuePair<RemoteDevice, string>> GetEmulatedDevices()
        {
            string ownFolder = Path.GetFullPath(Emulator.GetService<FileSystemService>().FilesRootFolder);
            // Every emulated device answers with the instance its BACnet database gives its device object.
            int deviceInstance = Emulator.GetService<BacnetDatabase>().GetObject(ObjectType.Device, 1, true).ObjectIdentifier.InstanceId;
            var devices = new List<KeyValuePair<RemoteDevice, string>>();
            foreach (DeviceTemplate template in Emulator.DeviceTemplateManager.DeviceTemplates)
            {
                string folderName = template.ModelName.Replace(Path.DirectorySeparatorChar, '-').Replace(Path.AltDirectorySeparatorChar, '-');
                string folder = Path.GetFullPath(Path.Combine(Helper.AppDataDirectory, folderName));
                if (!Directory.Exists(folder) || string.Equals(folder, ownFolder) || devices.Any(device => device.Value == folder))
                {
                    continue;
                }
                devices.Add(new KeyValuePair<RemoteDevice, string>(new RemoteDevice
                {
                    Name = template.ModelName,
                    InstanceNumber = deviceInstance,
                    NetworkNumber = LocalNetworkNumber,
                    IpAddress = IPAddress.Loopback.ToString(),
                    IpPort = BacnetIPPort,
                    Description = string.Empty,
                    Location = string.Empty,
                    ModelType = template.ModelType,
                    ModelName = template.ModelName
                }, folder));
            }
            return devices;
        }

        /// <summary>
        /// The device object and the objects of the resource files under the device's
        /// configuration folder (their Configuration/ObjectIdentifier "Type,Instance")
        /// </summary>
        private List<RemoteObject> ReadObjects(RemoteDevice device, string folder)
        {
            var objects = new List<RemoteObject>
            {
                new RemoteObject { ObjectType = ObjectType.Device.ToString(), ObjectInstance = device.InstanceNumber, ObjectName = device.Name, Description = device.Description }
            };
            string configurationFolder = Path.Combine(folder, "bacnet", "configuration");
            if (!Directory.Exists(configurationFolder))
            {
                return objects;
            }
            foreach (string file in Directory.GetFiles(configurationFolder, "*.xml", SearchOption.AllDirectories))
            {
                try
                {
                    XElement configuration = XDocument.Load(file).Root?.Element("Configuration");
                    string[] identifier = configuration?.Element("ObjectIdentifier")?.Value.Split(',');
                    if (identifier == null || identifier.Length != 2 || !Enum.TryParse(identifier[0], out ObjectType objectType))
                    {
                        continue;
                    }
                    objects.Add(new RemoteObject
                    {
                        ObjectType = objectType.ToString(),
                        ObjectInstance = int.Parse(identifier[1]),
                        ObjectName = configuration.Element("ObjectName")?.Value ?? string.Empty,
                        Description = configuration.Element("Description")?.Value ?? string.Empty
                    });
                }
                catch (Exception ex)
                {
                    Helper.Instance.DefaultLogger.Warn($"Resource file {file} of remote device {device.Name} not read", ex);
                }
            }
            return objects.OrderBy(obj => obj.ObjectType).ThenBy(obj => obj.ObjectInstance).ToList();
        }
    }
}
