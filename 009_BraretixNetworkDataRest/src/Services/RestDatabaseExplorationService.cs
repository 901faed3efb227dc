/*
 * Builds, once at construction, a browsable tree of networks, device folders and devices from the
 * device's network-tree XML. The constructor adds a device information service to the owner and
 * hands the network list to the owner as a child list; the owner must be a DynamicNetworkObject or
 * the cast throws. It then loads the tree and swallows any failure. Loading descends from networks
 * through nested folders to devices. Each device gets a database information service, and one with
 * a Window element also gets a proxy communication service and its own information, BACnet and
 * file services. GetDeviceByUniqueIdentifier searches the loaded tree.
 */
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using System;
using System.Collections.Generic;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services
{
	/// <summary>
	/// Service used for device network browsing.
	/// </summary>
	public class RestDatabaseExplorationService : IDatabaseExplorationService
	{
		INetworkObject m_Owner;
		List<INetwork> m_Networks = new List<INetwork>();

		public INetworkObject Owner
		{
			get { return m_Owner; }
		}

		public List<INetwork> Networks
		{
			get { return m_Networks; }
		}

		public RestDatabaseExplorationService(INetworkObject owner)
		{
			m_Owner = owner;

			// Make sure the device information service is available
			var infoService = new RestDeviceInformationService(owner);
			m_Owner.AddService(infoService);

			((DynamicNetworkObject)m_Owner).AddChildList(m_Networks);

			// Load networks
			try
			{
				// Networks are added to the list before their contents load, so a failure leaves
				// the tree partly built rather than empty.
				LoadNetworkTree();
			}
			catch (Exception)
			{
			}
		}

		void LoadNetworkTree()
		{
			// retrieve the REST communication service
			var com = m_Owner.GetService<IRestCommunicationService>();
			// Without a communication service on the owner the tree stays empty.
			if (com == null)
				return;

			var request = new GetNetworkTreeRequest();
			var response = com.SendRequest(request);

			var doc = new XmlDocument();
			doc.LoadXml(response.Content);

			// Only device networks under the NetworkTree named database and its Protocol named
			// bacnet are read.
			foreach (var networkNode in doc.SelectNodes("/*/NetworkTree[Name='database']/Protocols/Protocol[Name='bacnet']/DeviceNetworks/DeviceNetwork"))
			{
				var network = new DynamicNetwork(Owner);
				Networks.Add(network);

				LoadNetwork(network, (XmlNode)networkNode);

			}
		}

		void LoadNetwork(INetwork network, XmlNode networkNode)
		{
			// A missing Name element makes SelectSingleNode return null, so this line throws.
			network.Name = ((XmlNode)networkNode.SelectSingleNode("Name")).InnerText;

			foreach (var folderNode in networkNode.SelectNodes("DeviceFolders/DeviceFolder"))
			{
				var folder = new DynamicDeviceFolder(network);
				network.DeviceFolders.Add(folder);
				LoadDeviceFolder(folder, (XmlNode)folderNode);
			}

			foreach (var deviceNode in networkNode.SelectNodes("Devices/Device"))
			{
				var device = new DynamicDevice(network);
				network.Devices.Add(device);
				LoadDevice(device, (XmlNode)deviceNode);
			}
		}

		void LoadDeviceFolder(IDeviceFolder folder, XmlNode folderNode)
		{
			folder.Name = ((XmlNode)folderNode.SelectSingleNode("Name")).InnerText;

			foreach (var childFolderNode in folderNode.SelectNodes("DeviceFolders/DeviceFolder"))
			{
				var childfolder = new DynamicDeviceFolder(folder);
				folder.DeviceFolders.Add(childfolder);
				LoadDeviceFolder(childfolder, (XmlNode)childFolderNode);
			}

			foreach (var deviceNode in folderNode.SelectNodes("Devices/Device"))
			{
				var device = new DynamicDevice(folder);
				folder.Devices.Add(device);
				LoadDevice(device, (XmlNode)deviceNode);
			}
		}

		void LoadDevice(IDevice device, XmlNode deviceNode)
		{
			device.Name = ((XmlNode)deviceNode.SelectSingleNode("Name")).InnerText;

			// Its constructor reads Href and the optional Uid from the same Device node.
			RestDatabaseInformationService info = new RestDatabaseDeviceInformationService(device, deviceNode);
			device.AddService(info);

			if (((XmlNode)deviceNode).SelectSingleNode("Window") != null)
			{
				string baseUrl = ((XmlNode)deviceNode).SelectSingleNode("Window").InnerText;
				baseUrl = baseUrl.Trim(new char[] { ' ', '/' });
				// For example, " /api/rest/v1/db/dev1/ " trims to "api/rest/v1/db/dev1", loses the
				// prefix and its slash to become "db/dev1", and ends as "/db/dev1/".
				if (baseUrl.StartsWith("api/rest/v1"))
					baseUrl = baseUrl.Remove(0, "api/rest/v1".Length).TrimStart(new char[] { '/' });
				baseUrl = "/" + baseUrl + "/";

				var restCom = new ProxyRestCommunicationService(device, baseUrl);
				device.AddService(restCom);

				var deviceInfo = new RestDeviceInformationService(device);
				device.AddService(deviceInfo);

				var bacnetService = new RestBacnetService(device);
				device.AddService(bacnetService);

				var fileService = new RestFileService(device);
				device.AddService(fileService);
			}
		}

		public IDevice GetDeviceByUniqueIdentifier(string uid)
		{
			foreach (var network in Networks)
			{
				foreach (var d in network.Devices)
				{
					// Matching ignores case under the invariant culture, and the network's own
					// devices are checked before its folders.
					if (d.GetService<IDatabaseInformationService>() != null && string.Equals(d.GetService<IDatabaseInformationService>().UniqueIdentifier, uid, StringComparison.InvariantCultureIgnoreCase))
						return d;
				}

				foreach (var df in network.DeviceFolders)
				{
					var d = GetDeviceByUniqueIdentifier(df, uid);
					if (d != null)
						return d;
				}
			}
			return null;
		}

		private IDevice GetDeviceByUniqueIdentifier(IDeviceFolder deviceFolder, string uid)
		{
			// Within a folder, subfolders are searched before the folder's own devices.
			foreach (var df in deviceFolder.DeviceFolders)
			{
				var d = GetDeviceByUniqueIdentifier(df, uid);
				if (d != null)
					return d;
			}

			foreach (var d in deviceFolder.Devices)
			{
				if (d.GetService<IDatabaseInformationService>() != null && string.Equals(d.GetService<IDatabaseInformationService>().UniqueIdentifier, uid, StringComparison.InvariantCultureIgnoreCase))
					return d;
			}
			return null;
		}
	}
}
