/*
 * Builds a network tree from one GetNetworkTreeRequest response and finds devices in it. The
 * constructor registers a device information service and the Networks list on Owner, then loads
 * the tree. LoadNetwork, LoadDeviceFolder and LoadDevice walk the XML recursively, adding each
 * object to its parent before filling it. Every device gets a RestDatabaseDeviceInformationService
 * built from its own node, which also creates that device's REST services from the same node.
 * Lookups walk the tree depth-first.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using RestSharp;

using Braretix.Network.Data.Rest.Requests.V1;
using Braretix.Network.Data.Services;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
	/// <summary>
	/// Provides ways to explore databases through a REST provider.
	/// </summary>
	public class RestDatabaseExplorationService : RestService, IDatabaseExplorationService
	{
		public List<INetwork> Networks
		{
			get { return m_Networks; }
		}
		private List<INetwork> m_Networks = new List<INetwork>();

		public RestDatabaseExplorationService(INetworkObject owner)
			: base(owner)
		{
            // Device information should ALWAYS be instantiated
            var deviceInfo = new RestDeviceInformationService(owner);
            Owner.AddService(deviceInfo);
            
			// Network tree
			((DynamicNetworkObject)Owner).AddChildList(m_Networks);
			// Any failure while loading is swallowed, so Networks may stay empty or hold only the
			// networks read before the error. The Owner cast above is outside the try and throws
			// if Owner is not a DynamicNetworkObject.
			try
			{
				LoadNetworkTree();
			}
			catch (Exception)
			{
			}
        }
        
		private void LoadNetworkTree()
		{

			// Make the request
			var req = new GetNetworkTreeRequest();
			var resp = SendRequest(req);


			// Parse it
			var doc = new XmlDocument();
 			doc.LoadXml(resp.Content);

            // Add Database File Services
            var dbFileService = new RestDatabaseFileService(Owner);
            // Added once for the owner before any device is read, so it exists even when no
            // network matches.
            Owner.AddService(dbFileService);

			// Selects each DeviceNetwork inside a DeviceNetworks element at any depth below the
			// NetworkTree whose Name child is "database".
			foreach (XmlNode netNode in doc.SelectNodes("/*/NetworkTree[Name='database']/descendant::DeviceNetworks/DeviceNetwork"))
			{
				var net = new DynamicNetwork(Owner);
				// The network is added before it is filled, so a failure inside LoadNetwork leaves
				// a partly loaded network in the list.
				Networks.Add(net);

				LoadNetwork(net, netNode);
			}
		}

		private void LoadNetwork(INetwork network, XmlNode networkNode)
		{
			// Name is required, and a missing Name element throws, here and in the folder and
			// device loaders.
			network.Name = networkNode.SelectSingleNode("Name").InnerText;

			// Load nested folders
			foreach (XmlNode folderNode in networkNode.SelectNodes("DeviceFolders/DeviceFolder"))
			{
				var folder = new DynamicDeviceFolder(network);
				network.DeviceFolders.Add(folder);

				LoadDeviceFolder(folder, folderNode);
			}

			// Load devices
			foreach (XmlNode devNode in networkNode.SelectNodes("Devices/Device"))
			{
				var device = new DynamicDevice(network);
				network.Devices.Add(device);

				LoadDevice(device, devNode);
			}
		}

		private void LoadDeviceFolder(IDeviceFolder folder, XmlNode folderNode)
		{
			folder.Name = folderNode.SelectSingleNode("Name").InnerText;

			// Load nested folders
			foreach (XmlNode nestedNode in folderNode.SelectNodes("DeviceFolders/DeviceFolder"))
			{
				var nestedFolder = new DynamicDeviceFolder(folder);
				folder.DeviceFolders.Add(nestedFolder);

				// Recursion follows the XML nesting, so folder depth is bounded only by the
				// document.
				LoadDeviceFolder(nestedFolder, nestedNode);
			}

			// Load devices
			foreach (XmlNode devNode in folderNode.SelectNodes("Devices/Device"))
			{
				var device = new DynamicDevice(folder);
				folder.Devices.Add(device);

				LoadDevice(device, devNode);
			}
		}


		private void LoadDevice(IDevice device, XmlNode deviceNode)
		{
			device.Name = deviceNode.SelectSingleNode("Name").InnerText;

            // Add a database information service
			var service = new RestDatabaseDeviceInformationService(device, deviceNode);
			device.AddService(service);
            // The same device node feeds the constructor (uid, href, online state, names) and
            // RefreshServices (API versions and services), so RefreshServices reads from the node
            // rather than fetching.
            service.RefreshServices(deviceNode);

		}

        public IDevice GetDeviceByUniqueIdentifier(string uid)
        {
            foreach (INetwork network in Networks)
            {
                // Devices directly under a network are checked before its folders. The match
                // ignores case and skips devices without a database information service.
                foreach (IDevice device in network.Devices)
                {
                    if ((device.GetService<IDatabaseInformationService>() != null)
                        && (string.Equals(device.GetService<IDatabaseInformationService>().UniqueIdentifier, uid, StringComparison.InvariantCultureIgnoreCase)))
                    {
                        return device;
                    }
                }

                foreach (IDeviceFolder folder in network.DeviceFolders)
                {
                    var device = GetDeviceByUniqueIdentifier(folder, uid);
                    if (device != null) return device;
                }
            }

            // Returns null when no device matches, including when the tree failed to load.
            return null;
        }

        private IDevice GetDeviceByUniqueIdentifier(IDeviceFolder deviceFolder, string uid)
        {
            // Subfolders are searched before the folder's own devices, so a match deeper in the
            // tree wins over one at this level.
            foreach (IDeviceFolder subFolder in deviceFolder.DeviceFolders)
            {
                var device = GetDeviceByUniqueIdentifier(subFolder, uid);
                if (device != null) return device;
            }

            foreach (IDevice device in deviceFolder.Devices)
            {
                if ((device.GetService<IDatabaseInformationService>() != null)
                    && (string.Equals(device.GetService<IDatabaseInformationService>().UniqueIdentifier, uid, StringComparison.InvariantCultureIgnoreCase)))
                {
                    return device;
                }
            }
            return null;
        }

        public T FindFirstObject<T>(Predicate<T> predicate) where T : INetworkObject
        {
            foreach (INetwork network in this.Networks)
            {
                // Networks are searched in list order and the first non-null hit is returned.
                // default(T) means nothing was found.
                var obj = ((INetworkObject)network).FindFirstObject(predicate);
                if (obj != null) return obj;
            }
            return default(T);
        }
    }
}
