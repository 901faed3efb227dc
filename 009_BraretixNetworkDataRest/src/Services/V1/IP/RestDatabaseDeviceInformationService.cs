/*
 * Exposes a device's configuration-database entry (online state, name, model and supported REST
 * API versions) and builds the device's other REST services from that entry. The device's XML node
 * is either passed to the constructor and RefreshServices, or fetched whole by
 * ReadDatabaseInformation. It is parsed first into m_DeviceSupportedApiVersions, and
 * DeviceEffectiveApiVersion then decides which versioned BACnet and device-information services
 * are added to Owner. When the node lists SupportedServices, one service is created for each
 * recognized child. Otherwise a legacy path derives a URL from the Window element and adds a fixed
 * set of services for each API version. RefreshInformation polls the entry and reloads services
 * only when the device comes back online.
 */
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using Braretix.Shared.Xml;
using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;
using Braretix.Network.Data.Rest.ApiVersion;
using System.Collections.Generic;
using System.Globalization;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
    using Braretix.Network.Data.Rest.Requests.V1;
    /// <summary>
    /// Provides support for retrieving device information over a REST channel.
    /// </summary>
    public class RestDatabaseDeviceInformationService : RestDatabaseInformationService, IDatabaseDeviceInformationService
    {
        /// <summary>
        /// Single-bit mask tested against the hexadecimal ModelType. When that bit is set, the
        /// device defaults to Ecy2DefaultApiVersions instead of
        /// RestApiVersionHelper.DefaultApiVersions.
        /// </summary>
        private const ulong Ecy2ModelTypeMask   = 0x00000000_00800000;

        /// <summary>
        /// Gets if the device is online.
        /// </summary>
        public bool Online
        {
            // Set by the constructor from the Online element and changed only by
            // RefreshInformation. Unlike DeviceName, ModelName and ModelId, reading it calls no
            // Refresh.
            get { return m_Online; }
        }
        private bool m_Online;

        public string DeviceName
        {
            get 
            {
                // Refresh runs on every read, before the cached field is returned.
                this.Refresh();

                if (m_DeviceName != null)
                {
                    return m_DeviceName;
                }

                // A missing ControllerName element is reported as an empty string. ModelName and
                // ModelId have no such fallback and can return null.
                return string.Empty;
            }
        }
        private string m_DeviceName;

        public string ModelName
        {
            get 
            {
                this.Refresh();
                return m_ModelName;
            }
        }
        private string m_ModelName;

        public string ModelId
        {
            get 
            {
                this.Refresh();
                return m_ModelId;
            }
        }

        /// <summary>
        /// Gets the current REST API version as an integer.
        /// </summary>
        public uint DeviceEffectiveApiVersion
        {
            get
            {
                var versions = this.DeviceSupportedApiVersions;
                // The array is kept sorted ascending, so its last entry is the highest supported
                // version. While the array is still null, before RefreshServices has run, the
                // null-conditional yields null and the default is used. An empty array would yield
                // 0 here, because LastOrDefault on uint returns 0 rather than null.
                var lastSupportedApiVersion = versions?.LastOrDefault();
                if (lastSupportedApiVersion != null)
                {
                    return lastSupportedApiVersion.Value; // Use the last supported version
                }
                else
                {
                    return RestApiVersionHelper.DefaultApiVersions[0];
                }
            }
        }

        public bool ThirdParty
        {
            get { return false; }
        }

        private string m_ModelId;

        /// <summary>
        /// Written only by RefreshDeviceSupportedApiVersions and null until RefreshServices has
        /// run.
        /// </summary>
        private uint[] m_DeviceSupportedApiVersions;

        /// <summary>
        /// Gets the supported API versions as a array of integers sorted in ascending order.
        /// </summary>
        /// <value>The device supported API versions.</value>
        public uint[] DeviceSupportedApiVersions
        {
            get
            {
                return m_DeviceSupportedApiVersions;
            }
        }

        /// <summary>
        /// Raised by ChangeModelId after the new id has been stored.
        /// </summary>
        public event IDatabaseDeviceInformationService.ModelIdChangedEventHandler ModelIdChanged;

        public RestDatabaseDeviceInformationService(INetworkObject owner) : base(owner)
        { }

        /// <summary>
        /// Reads cached values from a device node of the configuration database. The base
        /// constructor takes Uid and Href from the same node. Missing elements leave the name,
        /// model name and model id null.
        /// </summary>
        public RestDatabaseDeviceInformationService(INetworkObject owner, XmlNode dbInfoNode) : base(owner, dbInfoNode)
        {
            m_Online = Convert.ToBoolean(XmlTools.GetElementValue("Online", dbInfoNode, false));
            m_DeviceName = XmlTools.GetElementValue("ControllerName", dbInfoNode, null);
            m_ModelName = XmlTools.GetElementValue("ModelName", dbInfoNode, null);
            m_ModelId = XmlTools.GetElementValue("ModelType", dbInfoNode, null);
        }

        /// <summary>
        /// Read the device database list "configuration database"
        /// </summary>
        /// <returns></returns>
        private string ReadDatabaseInformation()
        {
            var request = new GenericGetRequest();
            request.ResourcePath = "?encode=xml&depth=2"; // depth=2 is to get all properties
            var response = SendRequest(request);
            // Returns the raw response body. Callers parse it with XmlDocument.LoadXml, which
            // throws on empty or malformed content.
            return response.Content;
        }

        /// <summary>
        /// Refreshes the information.
        /// </summary>
        public override void RefreshInformation()
        {
            base.RefreshInformation();

            // Read the database information
            var content = ReadDatabaseInformation();
            var doc = new XmlDocument();
            doc.LoadXml(content);

            // Get the online state
            var onlineNode = doc.SelectSingleNode("/*/Online");
            // A missing Online element counts as offline. A present one must hold text
            // Convert.ToBoolean accepts ("True" or "False", any case), or a FormatException
            // escapes.
            bool online = false;
            if (onlineNode != null)
            {
                online = Convert.ToBoolean(onlineNode.InnerText);
            }

            // Notify if device changed online/offline state
            if (online != m_Online)
            {
                m_Online = online;
                // The connection-state notice goes through the owner's IRestCommunicationService
                // and is skipped silently if the owner has none.
                var comms = Owner.GetService<IRestCommunicationService>();
                if (comms != null)
                {
                    comms.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs(online, Owner));
                }

                // Services are rebuilt only on an offline-to-online change, and from the document
                // just fetched, so no second request is made. Staying online or going offline
                // leaves the service set as it was.
                if (m_Online == true)
                {
                    // Reload subservices info
                    RefreshServices(doc.DocumentElement);
                }
            }
        }
        /// <summary>
        /// Change controller model ID
        /// </summary>
        /// <param name="id"></param>
        public void ChangeModelId(string id)
        {
            var request = new ChangeModelIdRequest();
            request.ModelId = id;

            // The request is sent before the local id changes. If SendRequest throws, m_ModelId
            // keeps its old value and ModelIdChanged is not raised.
            SendRequest(request);
            m_ModelId = id;
            ModelIdChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// refresh device services
        /// </summary>
        public void RefreshServices()
        {
            // Read the database information
            var content = ReadDatabaseInformation();
            var doc = new XmlDocument();
            doc.LoadXml(content);
            // Unlike RefreshInformation, this rebuilds services whatever the online state.
            this.RefreshServices(doc.DocumentElement);
        }

         /// <summary>
        /// refresh device services based on a device node from the database list "configuration database"
        /// </summary>
        /// <param name="deviceNode"></param>
        public void RefreshServices(XmlNode deviceNode)
        {
            // Versions must be read first, because the BACnet branch below and the legacy path
            // both switch on DeviceEffectiveApiVersion, which reads the array set here.
            this.RefreshDeviceSupportedApiVersions(deviceNode);

            var refreshedServices = deviceNode.SelectSingleNode("SupportedServices");
            // An absent or childless SupportedServices element sends the device down the legacy
            // path, which chooses services from the API version instead.
            if (refreshedServices == null || !refreshedServices.HasChildNodes)
            {
                this.RefreshDeviceServicesLegacy(deviceNode);
                return;
            }

            foreach (XmlNode node in refreshedServices.SelectNodes("*"))
            {
                IRestService service = null;
                // Names are matched case-insensitively by lowercasing. Children with any other
                // name create no service and are skipped.
                string nodeName = node.Name.ToLower();
                
                if (nodeName == "databasefilerepository")
                {
                    service = new RestDatabaseFileService(Owner);
                }

                if (nodeName == "filerepository")
                {
                    service = new RestFileService(Owner);
                }

                if (nodeName == "bacnet")
                {
                    // Only versions 1 and 2 map to a BACnet implementation. Any other effective
                    // version throws and stops the loop, and services already added stay on Owner.
                    switch (this.DeviceEffectiveApiVersion)
                    {
                      case 1:
                        service = new V1.Bacnet.RestBacnetService(Owner);
                        break;

                      case 2:
                        service = new V2.Bacnet.RestBacnetService(Owner);
                        break;

                      default:
                        throw new NotSupportedException($"REST BACnet service v{this.DeviceEffectiveApiVersion} not supported.");
                    }
                }
                if (nodeName == "londevice")
                {
                    // The LON service receives ModelId, whose getter calls Refresh first.
                    service = new V1.Lon.RestLonService(Owner, this.ModelId);
                }

                if (service != null)
                {
                    Owner.AddService(service);
                    // Each recognized child must carry an Href element. Its text becomes the
                    // service's BaseUrl, assigned after the service is added to Owner.
                    service.BaseUrl = node.SelectSingleNode("Href").InnerText;
                }
            }
        }

        private void RefreshDeviceServicesLegacy(XmlNode deviceNode)
        {
            // On this path the database file service is added whether or not a URL is found.
            var dbFileService = new RestDatabaseFileService(Owner);
            Owner.AddService(dbFileService);
            
            // Creates device services based on API version
            string url = GetDeviceUrl(deviceNode);
            if (!string.IsNullOrEmpty(url))
            {
                // The proxy communication service receives the derived URL and the full
                // supported-version list.
                var restCommunications = new ProxyRestCommunicationService(Owner, url, this.DeviceSupportedApiVersions);
                Owner.AddService(restCommunications);

                // Version 1 adds device information, BACnet and file repository services. Version
                // 2 adds only device information and BACnet, both from the V2 namespaces. Any
                // other version throws after the proxy has already been added.
                switch (this.DeviceEffectiveApiVersion)
                {
                  case 1:
                    var deviceInfo = new RestDeviceInformationService(Owner);
                    Owner.AddService(deviceInfo);

                    var bacnet = new V1.Bacnet.RestBacnetService(Owner);
                    Owner.AddService(bacnet);

                    var fileRepo = new RestFileService(Owner);
                    Owner.AddService(fileRepo);
                    break;

                  case 2:
                    var deviceInfoV2 = new V2.IP.RestDeviceInformationService(this.Owner);
                    this.Owner.AddService(deviceInfoV2);

                    var bacnetV2 = new V2.Bacnet.RestBacnetService(this.Owner);
                    this.Owner.AddService(bacnetV2);
                    break;
                default:
                    throw new InvalidOperationException($"Unsupported v{this.DeviceEffectiveApiVersion} device services");
              }
            }
            else
            {
                // Without a Window element the proxy is still registered, with an empty URL, and
                // no versioned services are created.
                var restCommunications = new ProxyRestCommunicationService(Owner, string.Empty, this.DeviceSupportedApiVersions);
                Owner.AddService(restCommunications);
            }
        }

        private void RefreshDeviceSupportedApiVersions(XmlNode deviceNode)
        {
            XmlNode node = deviceNode.SelectSingleNode("SupportedAPIVersions");
            if (node == null)
            {
                // Fallback to the default API version based on device model type
                uint[] defaultApiVersions;
                // Without a SupportedAPIVersions element, defaults come from ModelType. A missing
                // or unparsable ModelType makes the Try method fail, and the library defaults are
                // used instead.
                if (this.TryGetDefaultSupportedApiVersionsFromDeviceModelType(deviceNode.SelectSingleNode("ModelType")?.InnerText, out defaultApiVersions))
                {
                    this.m_DeviceSupportedApiVersions = defaultApiVersions;
                }
                else
                {
                    this.m_DeviceSupportedApiVersions = RestApiVersionHelper.DefaultApiVersions;
                }
                return;
            }
            // Example: the text "2, 1,x,2" splits into "2", " 1", "x" and "2". uint.TryParse
            // allows surrounding whitespace, so " 1" parses, "x" is dropped and the repeated 2 is
            // skipped. That gives {2, 1}, sorted to {1, 2}, so DeviceEffectiveApiVersion is 2.
            string[] deviceSupportedApiVersions = node.InnerText.Split(',');
            var versions = new List<uint>();
            foreach (var version in deviceSupportedApiVersions)
            {
                uint parsedVersion;
                if (uint.TryParse(version, out parsedVersion))
                {
                    if (!versions.Contains(parsedVersion))
                    {
                        versions.Add(parsedVersion);
                    }
                }
            }

            // If nothing parses, the library defaults are used rather than an empty array.
            if (versions.Count == 0)
            {
                this.m_DeviceSupportedApiVersions = RestApiVersionHelper.DefaultApiVersions;
            }
            else
            {
                versions.Sort();
                this.m_DeviceSupportedApiVersions = versions.ToArray();
            }
        }

        /// <summary>
        /// Any exception from the parser, including one for a null or non-hex model type, becomes a
        /// false result with versions set to null.
        /// </summary>
        private bool TryGetDefaultSupportedApiVersionsFromDeviceModelType(string modelType, out uint[] versions)
        {
            try
            {
                versions =  this.GetDefaultSupportedApiVersionsFromDeviceModelType(modelType);
            }
            catch
            {
                versions = null;
                return false;
            }
            return true;
        }

        private uint[] GetDefaultSupportedApiVersionsFromDeviceModelType(string modelType)
        {
            if (modelType == null)
            {
                throw new ArgumentNullException(nameof(modelType), $"{nameof(modelType)} argument cannot be null.");
            }
            ulong modelTypeAsInteger;
            try
            {
                // ModelType is read as hexadecimal with no 0x prefix. Any parse failure, including
                // overflow past 64 bits, is rethrown as FormatException.
                modelTypeAsInteger = ulong.Parse(modelType, NumberStyles.AllowHexSpecifier);
            }
            catch
            {
                throw new FormatException("Invalid device's model type format");
            }

            // Example: "800001" parses to 0x800001, and ANDing it with the mask leaves the mask
            // itself, so Ecy2DefaultApiVersions ({2}) is returned. "1" gives 0 and the library
            // defaults.
            if ((modelTypeAsInteger & Ecy2ModelTypeMask) == Ecy2ModelTypeMask)
            {
                return Ecy2DefaultApiVersions;
            }
            return RestApiVersionHelper.DefaultApiVersions;
        }

        /// <summary>
        /// This array is assigned by reference into m_DeviceSupportedApiVersions for matching model
        /// types.
        /// </summary>
        public static readonly uint[] Ecy2DefaultApiVersions = new uint[]{ 2 };

        private string GetDeviceUrl(XmlNode deviceNode)
        {
            // Only the Window element supplies the legacy URL. Without it, an empty string is
            // returned.
            var windowNode = deviceNode.SelectSingleNode("Window");
            if (windowNode != null)
            {
                string url = windowNode.InnerText;

                // Fix some device's firmwares returning invalid URL
                url = url.Trim(' ', '/');
                // A leading "api/rest" is removed and the remaining slash trimmed, so
                // "api/rest/v1/devices/5" becomes "v1/devices/5" and the method returns
                // "v1/devices/5/".
                if (url.StartsWith("api/rest/v"))
                {
                    url = url.Remove(0, "api/rest".Length).TrimStart('/');
                }

                var match = Regex.Match(url, @"api/rest/v(?<Version>\d+)$");
                if (match.Success)
                {
                    // The removed length is the digit count plus two, covering the slash and the v
                    // before the digits. Example: "devices/5/api/rest/v12" matches with Version
                    // "12", so 4 characters ("/v12") are removed and the method returns
                    // "devices/5/api/rest/".
                    int versionLength = match.Groups["Version"].Value.Length + "v/".Length;
                    url = url.Remove(url.Length - versionLength, versionLength);
                }

                // Add trailing slash
                return url + "/";
            }

            return string.Empty;
        }
    }
}
