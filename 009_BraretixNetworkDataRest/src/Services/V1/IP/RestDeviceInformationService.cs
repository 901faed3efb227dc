/*
 * Reads a device's identity, software version, network addresses, BACnet device instance and
 * installed extensions from one REST information request, and caches the parsed values in fields
 * that the property getters return. Most getters call Refresh first. DeviceInstance and
 * PrimaryWiFiMacAddress instead call RefreshInformation directly, and only while their field still
 * holds its unset value. RefreshInformation is the one place that fills every field, by walking
 * the XML body of the response. Extension discovery is a separate pair of calls:
 * DiscoverExtensions posts a start request, and IsDiscoveringExtensions polls the discovery state.
 */
using System;
using System.Collections.Generic;
using System.Net;
using Braretix.Network.Data.Rest.Requests;
using System.Xml;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;
using System.Text.RegularExpressions;
using RestSharp;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
	using Braretix.Network.Data.Rest.Requests.V1;
    /// <summary>
	/// Class to retrieve the device's information using its REST interface.
	/// </summary>
	/// <remarks>
	/// <para>
	/// This service uses the generic REST API to retrieve the device's information.
	/// </para>
	/// </remarks>
	public class RestDeviceInformationService : RestService, IDeviceInformationService
    {
		#region Constants
		private const string StartExtensionsDiscoveryRestPath = "info/extension-management/discovery/start";
		/// <summary>
		/// The status path asks for an XML encoding because IsDiscoveringExtensions parses the body
		/// as XML.
		/// </summary>
		private const string ExtensionsDiscoveryStatusRestPath = "info/extension-management/discovery?encode=xml";
		#endregion

		#region Member variables
		private string m_DeviceName;
		private string m_ModelName;
		private string m_ModelId;
		private string m_HostId;
		private Version m_SoftwareVersion;
		private IPAddress m_IPAddress;
		private string m_MacAddress;
		private IPAddress m_IPAddressUsb1;
		private string m_MacAddressUsb1;
		/// <summary>
		/// int.MinValue marks the instance as not yet known or not parseable, and the
		/// DeviceInstance getter fetches again while it holds this value.
		/// </summary>
		private int m_DeviceInstance = int.MinValue;
		/// <summary>
		/// The list is created once and reused, and RefreshInformation clears and refills this same
		/// list, so a reference obtained earlier sees later refreshes.
		/// </summary>
		private List<DeviceExtensionInfo> m_DeviceExtensions = new List<DeviceExtensionInfo>();
		#endregion

		#region Properties
		///<inheritdoc/>
		public string DeviceName
        {
            get 
            {
				this.Refresh();
				// Unlike the other string getters, this one returns a missing controller name as
				// an empty string rather than null.
				if (m_DeviceName != null)
					return m_DeviceName;
				else
					return string.Empty;
			}
        }

		///<inheritdoc/>
		public string ModelName
        {
            get 
            {
                this.Refresh();
                return m_ModelName;
            }
        }

		///<inheritdoc/>
		public string ModelId
        {
            get
            {
                this.Refresh();
                return m_ModelId;
            }
        }

		///<inheritdoc/>
		public string HostId
		{
			// This getter refreshes the cached information before returning HostId.
			get { this.Refresh(); return m_HostId; }
		}

		///<inheritdoc/>
		public Version SoftwareVersion
        {
            get
            {
                this.Refresh();
                return m_SoftwareVersion;
            }
        }

		///<inheritdoc/>
		public int DeviceInstance
        {
            get 
            {
                // Fetches only while the sentinel is set, so once a valid instance is parsed,
                // later reads make no request; a device with no parseable instance is asked again
                // on every read.
                if (m_DeviceInstance == int.MinValue)
                    RefreshInformation();
                return m_DeviceInstance; 
            }
        }

		///<inheritdoc/>
		public string MacAddress
        {
            get
            {
				this.Refresh();
                return m_MacAddress; 
            }
        }

		///<inheritdoc/>
		public IPAddress IPAddress
        {
            get
            {
                this.Refresh();
                return m_IPAddress; 
            }
        }

		///<inheritdoc/>
		public string PrimaryWiFiMacAddress
		{
			get
			{
				// Fetches while the address is null or empty, so a device without a usb1 adapter
				// triggers a request on every read.
				if (string.IsNullOrEmpty(m_MacAddressUsb1))
					RefreshInformation();
				return m_MacAddressUsb1;
			}
		}

		///<inheritdoc/>
		public IPAddress PrimaryWiFiIPAddress
		{
			get
			{
				this.Refresh();
				return m_IPAddressUsb1;
			}
		}

		///<inheritdoc/>
		public List<DeviceExtensionInfo> DeviceExtensions
		{
			get
			{
				// The list is created at construction and only cleared after that, so the cached
				// information is refreshed here instead of testing the field for null.
				this.Refresh();
				return m_DeviceExtensions;
			}
		}

		///<inheritdoc/>
		public bool IsRefreshed { get; protected set; }
		#endregion

		#region Constructors
		/// <summary>
		/// Base constructor.
		/// </summary>
		/// <param name="owner">The network object that owns this service.</param>
		public RestDeviceInformationService(INetworkObject owner): base(owner) { }
		#endregion

		#region Implementation
		///<inheritdoc/>
		public void RefreshInformation()
        {
			InformationRequest request = new InformationRequest();
			IRestResponse response = SendRequest(request);
			var xmlDoc = new XmlDocument();
			// An empty or malformed response body makes LoadXml throw before any field is
			// assigned, so the cached values stay as they were.
			xmlDoc.LoadXml(response.Content);
			var deviceNode = xmlDoc.SelectSingleNode("/*");
			if(deviceNode != null)
            {
				m_DeviceName = XmlTools.GetElementValue("Device/ControllerName", deviceNode, null);
				m_ModelName = XmlTools.GetElementValue("Device/ModelName", deviceNode, null);
				m_ModelId = XmlTools.GetElementValue("Device/ModelType", deviceNode, null);
				m_HostId = XmlTools.GetElementValue("Device/HostId", deviceNode, string.Empty);

				var softwareVersion = XmlTools.GetElementValue("Device/SoftwareVersion", deviceNode);
				// A string that Version cannot parse falls back to its first dotted run of digits:
				// "3.2.1-rc" fails TryParse, the regex matches "3.2.1", and that parses to 3.2.1.
				// If neither attempt works, the version is null.
				if (!Version.TryParse(softwareVersion, out m_SoftwareVersion))
				{					
					string expression = @"(?<Major>\d*)\.(?<Minor>\d*)(\.(?<Build>\d*)(\.(?<Revision>\d*))?)?";
					Match match = Regex.Match(softwareVersion, expression);
					if (!match.Success || !Version.TryParse(match.ToString(), out m_SoftwareVersion))
					{
						m_SoftwareVersion = null;
					}
				}

				m_MacAddress = XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='ethernet']/MacAddress", deviceNode, null);
				// Only the adapter whose Interface element is 'ethernet' is read, and an absent or
				// unparseable address leaves the field null.
				if (!IPAddress.TryParse(XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='ethernet']/IpAddress", deviceNode), out m_IPAddress))
					m_IPAddress = null;

				m_MacAddressUsb1 = XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='usb1']/MacAddress", deviceNode, null);
				if (!IPAddress.TryParse(XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='usb1']/IpAddress", deviceNode), out m_IPAddressUsb1))
					m_IPAddressUsb1 = null;

				// TryParse writes 0 on failure, so the sentinel is restored to keep 0 from passing
				// as a real instance.
				if (!int.TryParse(XmlTools.GetElementValue("Bacnet/DeviceInstance", deviceNode), out m_DeviceInstance))
					m_DeviceInstance = int.MinValue;

				// Device extensions.
				m_DeviceExtensions.Clear();
				// Clearing first keeps repeated refreshes from piling up duplicates, and each
				// Extension node is handed whole to DeviceExtensionInfo for parsing.
				var extensionNodes = deviceNode.SelectNodes("ExtensionManagement/Extensions/Extension");
				if (extensionNodes != null)
				{
					foreach (XmlNode extensionNode in extensionNodes)
					{
						var extensionInfo = new DeviceExtensionInfo(extensionNode);
						m_DeviceExtensions.Add(extensionInfo);
					}
				}
			}
        }

        /// <inheritdoc/>
        void ISupportCaching.SetRefreshed()
        {
            // Nothing in this class sets IsRefreshed back to false.
            IsRefreshed = true;
        }

		///<inheritdoc/>
		public void DiscoverExtensions()
		{
			GenericPostRequest request = new GenericPostRequest();
			request.ApiVersions = new uint[] { 1 };
			request.ResourcePath = StartExtensionsDiscoveryRestPath;
			// The response is not inspected; progress is read afterwards through
			// IsDiscoveringExtensions.
			SendRequest(request);
		}

		///<inheritdoc/>
		public bool IsDiscoveringExtensions()
		{
			GenericGetRequest request = new GenericGetRequest();
			request.ApiVersions = new uint[] { 1 };
			request.ResourcePath = ExtensionsDiscoveryStatusRestPath;
			var response = SendRequest(request);
			var xmlDoc = new XmlDocument();
			xmlDoc.LoadXml(response.Content);
			// State is looked up as a child of the root element, and a missing State node or any
			// text other than 'running', compared without regard to case, yields false.
			var stateNode = xmlDoc.SelectSingleNode("*/State");
			return stateNode != null && stateNode.InnerText.Equals("running", StringComparison.InvariantCultureIgnoreCase);
		}
		#endregion
	}
}
