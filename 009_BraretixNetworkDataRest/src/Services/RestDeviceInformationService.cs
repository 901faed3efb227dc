/*
 * Fetches device information as one XML reply through the owner's REST communication service and
 * caches the parsed fields. Most properties call Refresh before returning their field.
 * DeviceInstance and PrimaryWiFiMacAddress call RefreshInformation only while their field still
 * holds its unset value: int.MinValue for DeviceInstance, null or empty for PrimaryWiFiMacAddress.
 * RefreshInformation overwrites every cached field from a single reply and rebuilds the extension
 * list. It leaves everything unchanged when the owner has no communication service.
 * DiscoverExtensions starts extension discovery, and IsDiscoveringExtensions polls it, each
 * through its own fixed REST path.
 */
using System.Text.RegularExpressions;
using System.Xml;

using Braretix.Network.Data.Rest.Enumerations;
using Braretix.Network.Data.Rest.Requests;
using System.Net;
using RestSharp;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;
using System;
using System.Collections.Generic;

namespace Braretix.Network.Data.Rest.Services
{
    public class RestDeviceInformationService : IDeviceInformationService
    {
        private const string StartExtensionsDiscoveryRestPath = "info/extension-management/discovery/start";
        /// <summary>
        /// The query string asks for an XML-encoded status, which IsDiscoveringExtensions loads as
        /// XML.
        /// </summary>
        private const string ExtensionsDiscoveryStatusRestPath = "info/extension-management/discovery?encode=xml";
        #region ISupportCaching Members
        public INetworkObject Owner
        {
            get { return m_Owner; }
        }

        private INetworkObject m_Owner;

        public string DeviceName
        {
            get 
            {
                this.Refresh();
                // Returns an empty string rather than null when the reply had no ControllerName or
                // nothing has been loaded yet.
                return m_DeviceName != null ? m_DeviceName : string.Empty; 
            }
        }
        private string m_DeviceName;

        public string ModelName
        {
            get { this.Refresh(); return m_ModelName; }
        }
        private string m_ModelName;

        public string ModelId
        {
            get { this.Refresh(); return m_ModelId; }
        }
        private string m_ModelId;

        /// <summary>
        /// HostId is read after the cached information is refreshed.
        /// </summary>
        public string HostId
        {
            get { this.Refresh(); return m_HostId; }
        }
        private string m_HostId;

        public Version SoftwareVersion
        {
            get { this.Refresh(); return m_SoftwareVersion; }
        }
        private Version m_SoftwareVersion;
        
        public int DeviceInstance
        {
            get
            {
                // int.MinValue marks an unknown instance. RefreshInformation also restores it when
                // the reply's value is missing or not an integer, so such a device sends a new
                // request on every read.
                if (m_DeviceInstance == int.MinValue)
                {
                    RefreshInformation();
                }

                return m_DeviceInstance;
            }
        }
        private int m_DeviceInstance = int.MinValue;

        public string MacAddress
        {
            get
            { 
                this.Refresh(); 
                return m_MacAddress; 
            }
        }
        private string m_MacAddress;

        public IPAddress IPAddress
        {
            get
            { 
                this.Refresh(); 
                return m_IPAddress; 
            }
        }
        private IPAddress m_IPAddress;

        public string PrimaryWiFiMacAddress
        {
            get
            { 
                // A device whose reply has no usb1 adapter leaves this field null, so each read of
                // this property sends another request.
                if(string.IsNullOrEmpty(m_MacAddressUsb1))
                {
                    this.RefreshInformation();
                }

                return m_MacAddressUsb1; 
            }
        }
        private string m_MacAddressUsb1;

        public IPAddress PrimaryWiFiIPAddress
        {
            get { this.Refresh(); return m_IPAddressUsb1; }
        }
        private IPAddress m_IPAddressUsb1;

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
        /// <summary>
        /// The same list instance is kept for the object's lifetime, so a caller holding it sees it
        /// emptied and refilled by each RefreshInformation.
        /// </summary>
        private List<DeviceExtensionInfo> m_DeviceExtensions = new List<DeviceExtensionInfo>();

        /// <summary>
        /// Only ISupportCaching.SetRefreshed sets this to true, and nothing in this class sets it
        /// back to false.
        /// </summary>
        public bool IsRefreshed { get; protected set; }
        #endregion


        public RestDeviceInformationService(INetworkObject owner)
        {
            m_Owner = owner;
        }

        public void RefreshInformation()
        {
            var service = m_Owner.GetService<IRestCommunicationService>();
            // With no communication service the cached fields keep whatever earlier calls stored.
            if (service == null)
            {
                return;
            }

            var request = new InformationRequest();
            // The reply status is not checked here. LoadXml throws on content that is not XML, and
            // that exception leaves the method with earlier values still cached.
            var response = service.SendRequest(request);

            var doc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities named in the
            // reply.
            doc.XmlResolver = null;
            doc.LoadXml(response.Content);
            // Selects the document element; every path below is relative to it.
            var rootNode = doc.SelectSingleNode("/*");

            if (rootNode != null)
            {
                // Missing name and model elements become null, while a missing HostId becomes an
                // empty string.
                m_DeviceName = XmlTools.GetElementValue("Device/ControllerName", rootNode, null);
                m_ModelName = XmlTools.GetElementValue("Device/ModelName", rootNode, null);
                m_ModelId = XmlTools.GetElementValue("Device/ModelType", rootNode, null);
                m_HostId = XmlTools.GetElementValue("Device/HostId", rootNode, string.Empty);
                var swVersion = XmlTools.GetElementValue("Device/SoftwareVersion", rootNode);
                // Version.TryParse needs two to four dotted numbers. For "V2.1.0 beta" it fails,
                // and the regex then takes the first dotted numeric run, "2.1.0", which parses to
                // 2.1.0. If neither attempt succeeds, the version is null.
                if (!Version.TryParse(swVersion, out m_SoftwareVersion))
                {
                    const string versionFormat = @"(?<Major>\d*)\.(?<Minor>\d*)(\.(?<Build>\d*)(\.(?<Revision>\d*))?)?";
                    Match swVersionMatch = Regex.Match(swVersion, versionFormat);
                    if (!swVersionMatch.Success || !Version.TryParse(swVersionMatch.ToString(), out m_SoftwareVersion))
                    {
                        m_SoftwareVersion = null;
                    }
                }
                // The XPath predicate picks the Adapter whose Interface child is exactly
                // 'ethernet'; the comparison is case-sensitive.
                m_MacAddress = XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='ethernet']/MacAddress", rootNode, null);
                // A missing or unparsable address leaves the field null.
                if (!System.Net.IPAddress.TryParse(XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='ethernet']/IpAddress", rootNode), out m_IPAddress))
                {
                    m_IPAddress = null;
                }

                m_MacAddressUsb1 = XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='usb1']/MacAddress", rootNode, null);
                if (!System.Net.IPAddress.TryParse(XmlTools.GetElementValue("Network/Adapters/Adapter[Interface='usb1']/IpAddress", rootNode), out m_IPAddressUsb1))
                {
                    m_IPAddressUsb1 = null;
                }

                // int.TryParse writes 0 when it fails, so the field is reset to int.MinValue. This
                // keeps a bad value from looking like device instance 0.
                if (!int.TryParse(XmlTools.GetElementValue("Bacnet/DeviceInstance", rootNode), out m_DeviceInstance))
                {
                    m_DeviceInstance = int.MinValue;
                }

                // Clearing first keeps repeated refreshes from piling up duplicate entries in the
                // shared list.
                m_DeviceExtensions.Clear();
                var extensionNodes = rootNode.SelectNodes("ExtensionManagement/Extensions/Extension");
                if (extensionNodes != null)
                {
                    foreach (var extension in extensionNodes)
                    {
                        // Each Extension element becomes one DeviceExtensionInfo, added in
                        // document order.
                        var info = new DeviceExtensionInfo((XmlNode)extension);
                        m_DeviceExtensions.Add(info);
                    }
                }
            }
        }


        /// <summary>
        /// Explicit interface implementation, reachable only through an ISupportCaching reference.
        /// </summary>
        void ISupportCaching.SetRefreshed()
        {
            this.IsRefreshed = true;
        }

        /// <summary>
        /// Sends the start request and discards the reply; callers poll IsDiscoveringExtensions to
        /// follow progress.
        /// </summary>
        public void DiscoverExtensions()
        {
            var service = m_Owner.GetService<IRestCommunicationService>();
            if (service == null)
            {
                return;
            }

            var request = new GenericPostRequest();
            request.ResourcePath = StartExtensionsDiscoveryRestPath;
            service.SendRequest(request);
        }

        public bool IsDiscoveringExtensions()
        {
            var service = m_Owner.GetService<IRestCommunicationService>();
            if (service == null)
            {
                return false;
            }

            var request = new GenericGetRequest();
            request.ResourcePath = ExtensionsDiscoveryStatusRestPath;
            var response = service.SendRequest(request);

            var doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(response.Content);
            // Looks for a State element directly under the root element. A missing State counts as
            // not running, and "Running" matches in any letter case.
            var node = doc.SelectSingleNode("*/State");
            return node != null ? node.InnerText.Equals("running", StringComparison.InvariantCultureIgnoreCase) : false;
        }
    }
}
