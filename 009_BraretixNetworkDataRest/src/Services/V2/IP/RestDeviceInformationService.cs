/*
 * Reads and caches a device's platform details, BACnet device instance, installed packages,
 * extension modules and network interfaces over REST API version 2, and tracks whether the device
 * is online. RefreshInformation runs four refreshes that fill the private fields. Some getters
 * call Refresh first; others call RefreshInformation only while their field still holds its unset
 * value. State queries host-id and reports any change through the owner's
 * IRestCommunicationService. Extension lookup and discovery choose between the extensions service
 * and the hardware-io service by probing services/extensions/discover-job, and discovery jobs are
 * checked through services/jobs.
 */
using Braretix.Network.Data.Rest.Enumerations;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;

namespace Braretix.Network.Data.Rest.Services.V2.IP
{
    public class RestDeviceInformationService : RestService, IDeviceInformationService, IService, ISupportCaching
    {
        /// <summary>
        /// Returned when a job request or its parsing fails; IsDiscoveringExtensions reads it as no
        /// running job.
        /// </summary>
        private const int InvalidJobId = -1;

        private string m_DeviceName;

        private string m_ModelName;

        private string m_ModelId;

        private string m_HostId;

        private string m_OsVersion;

        private string m_FrameworkVersion;

        /// <summary>
        /// int.MinValue means not yet read. A failed BACnet read stores -1, which then counts as
        /// read and is not fetched again.
        /// </summary>
        private int m_DeviceInstance = int.MinValue;

        /// <summary>
        /// Starts as a non-null empty list, so the DeviceExtensions getter refreshes through the
        /// cache instead of testing it for null.
        /// </summary>
        private List<ModuleExtensionInfo> m_DeviceExtensions = new List<ModuleExtensionInfo>();

        /// <summary>
        /// Undefined sends State to RefreshState on read. GetDeviceStateInformation can itself
        /// return Undefined, and State then queries again on the next read.
        /// </summary>
        private Enumerations.RestDeviceStatus m_CurrentState = Enumerations.RestDeviceStatus.Undefined;

        /// <summary>
        /// Null until RefreshInformation fills it; RefreshPackageInformation replaces it with a new
        /// list.
        /// </summary>
        private List<PackageInfo> m_InstalledPackages;

        /// <summary>
        /// Null until RefreshPlatformInformation fills it from the network node.
        /// </summary>
        private List<NetworkInterfaceInfo> m_NetworkInterfaces;

        public System.Version SoftwareVersion { get; } = new System.Version(0, 0, 0, 0);

        public string DeviceName
        {
            get
            {
                this.Refresh();
                // A null name is returned as an empty string.
                return m_DeviceName ?? string.Empty;
            }
        }

        public string ModelName
        {
            get
            {
                this.Refresh();
                return m_ModelName;
            }
        }

        public string ModelId
        {
            get
            {
                this.Refresh();
                return m_ModelId;
            }
        }

        /// <summary>
        /// Read after the cached information is refreshed.
        /// </summary>
        public string HostId
        {
            get
            {
                this.Refresh();
                return m_HostId;
            }
        }

        public string OsVersion
        {
            get
            {
                this.Refresh();
                return m_OsVersion;
            }
        }

        public string FrameworkVersion
        {
            get
            {
                this.Refresh();
                return m_FrameworkVersion;
            }
        }

        public int DeviceInstance
        {
            get
            {
                // The first read runs the full RefreshInformation, and failures in its platform or
                // package requests propagate out of this getter.
                if (m_DeviceInstance == int.MinValue)
                {
                    RefreshInformation();
                }
                return m_DeviceInstance;
            }
        }

        public List<ModuleExtensionInfo> DeviceExtensions
        {
            get
            {
                this.Refresh();
                return m_DeviceExtensions;
            }
        }

        public List<PackageInfo> InstalledPackages
        {
            get
            {
                // This getter and NetworkInterfaces refresh only while their field is null, not on
                // every read.
                if (m_InstalledPackages == null)
                {
                    RefreshInformation();
                }
                return m_InstalledPackages;
            }
        }

        public List<NetworkInterfaceInfo> NetworkInterfaces
        {
            get
            {
                if (m_NetworkInterfaces == null)
                {
                    RefreshInformation();
                }
                return m_NetworkInterfaces;
            }
        }

        /// <summary>
        /// Only ISupportCaching.SetRefreshed sets it, always to true; nothing in this class sets it
        /// back to false.
        /// </summary>
        public bool IsRefreshed
        {
            get;
            protected set;
        }

        public RestDeviceStatus State
        {
            get
            {
                if (m_CurrentState == RestDeviceStatus.Undefined)
                {
                    RefreshState();
                }
                return m_CurrentState;
            }
        }

        public RestDeviceInformationService(INetworkObject owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Order matters: the platform and package refreshes let exceptions escape, so a failure in
        /// either skips every later step. The BACnet and extension steps catch their own errors.
        /// </summary>
        public void RefreshInformation()
        {
            RefreshPlatformInformation();
            RefreshBacnetInformation();
            RefreshPackageInformation();
            RefreshExtensionInformation();
        }

        /// <summary>
        /// Explicit interface implementation, reachable only through an ISupportCaching reference.
        /// </summary>
        void ISupportCaching.SetRefreshed()
        {
            IsRefreshed = true;
        }

        public void RefreshState()
        {
            // The previous state is kept so a notification goes out only on a change.
            Enumerations.RestDeviceStatus oldState = m_CurrentState;
            Exception inError = null;

            try
            {
                m_CurrentState = GetDeviceStateInformation();
            }
            catch (Exception ex)
            {
                // Any exception counts as offline. The exception is kept so the notification can
                // say whether authentication failed.
                m_CurrentState = Enumerations.RestDeviceStatus.NotOnline;
                inError = ex;
            }

            IRestCommunicationService service = Owner.GetService<IRestCommunicationService>();

            // Example: Undefined to Operational reports connected with no error; Operational to
            // NotOnline after a login failure reports not connected, in error, with authentication
            // failed.
            if ((oldState != m_CurrentState) && (service != null))
            {
                service.NotifyConnectionStateChanged(new ConnectionStateChangedEventArgs((m_CurrentState != Enumerations.RestDeviceStatus.NotOnline), Owner, inError != null, HasAuthenticationFailed(inError)));
            }
        }

        private RestDeviceStatus GetDeviceStateInformation()
        {
            var request = new GenericGetRequest();
            request.ApiVersions = new uint[] { 2 };
            request.ResourcePath = "services/platform/host-id";

            var response = SendRequest(request);
            var node = JObject.Parse(response.Content);

            // A missing or empty host id gives Undefined rather than Operational; request failures
            // are turned into NotOnline by RefreshState.
            if (string.IsNullOrEmpty((string)node.SelectToken("$value")))
            {
                return RestDeviceStatus.Undefined;
            }

            return RestDeviceStatus.Operational;
        }

        /// <summary>
        /// Searches every flattened inner exception of an AggregateException, then the base
        /// exception, for the text "authentication failed." compared in lower case; null gives
        /// false.
        /// </summary>
        private static bool HasAuthenticationFailed(Exception exception)
        {
            if (exception != null)
            {
                if (exception is AggregateException aggregateException)
                {
                    foreach (Exception ex in aggregateException.Flatten().InnerExceptions)
                    {
                        if (ex.Message.ToLower().Contains("authentication failed."))
                        {
                            return true;
                        }
                    }
                }

                Exception baseException = exception.GetBaseException();
                if ((baseException != null) && baseException.Message.ToLower().Contains("authentication failed."))
                {
                    return true;
                }
            }

            return false;
        }

        private void RefreshPlatformInformation()
        {
            GenericGetRequest platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            // The $select query limits the response to the fields read below.
            platformReq.ResourcePath = "services/platform?$select=model-name,model-revision,model-id,os-version,framework-version,host-id,network";
            var platformResp = SendRequest(platformReq);
            var node = JObject.Parse(platformResp.Content);

            m_ModelName = (string)node.SelectToken("model-name");
            string modelRevision = (string)node.SelectToken("model-revision");
            if (!string.IsNullOrEmpty(modelRevision))
            {
                // Example: model-name "X" and model-revision "B" give "X Rev B"; an empty revision
                // leaves the name unchanged.
                m_ModelName = m_ModelName + " Rev " + modelRevision;
            }
            m_ModelId = (string)node.SelectToken("model-id");
            m_OsVersion = (string)node.SelectToken("os-version");
            m_FrameworkVersion = (string)node.SelectToken("framework-version");

            m_HostId = (string)node.SelectToken("host-id");

            // The hostname from the network node is used, falling back to the model name
            // (including any revision) when it is missing or empty.
            m_DeviceName = GetDeviceNameFromJson(node.SelectToken("network"), m_ModelName);

            m_NetworkInterfaces = GetNetworkInterfacesFromJson(node.SelectToken("network"));
        }

        private string GetDeviceNameFromJson(JToken networkNode, string defaultName)
        {
            string deviceName = (string)networkNode.SelectToken("hostname");

            if (string.IsNullOrEmpty(deviceName))
            {
                deviceName = defaultName;
            }

            return deviceName;
        }

        private List<NetworkInterfaceInfo> GetNetworkInterfacesFromJson(JToken networkNode)
        {
            List<NetworkInterfaceInfo> infos = new List<NetworkInterfaceInfo>();
            // interfaces.* yields every child of interfaces, whether array items or object values.
            var interfaceNodes = networkNode.SelectTokens("interfaces.*");
            foreach (var child in interfaceNodes)
            {
                string key = (string)child.SelectToken("key");
                // The key picks the subtype; primary, secondary and any unrecognized key all
                // become plain Ethernet entries.
                switch (key)
                {
                    case NetworkWirelessInterfaceInfo.InterfaceName:
                        infos.Add(new NetworkWirelessInterfaceInfo(child));
                        break;
                    case NetworkBridgeInterfaceInfo.InterfaceName:
                        infos.Add(new NetworkBridgeInterfaceInfo(child));
                        break;
                    case NetworkAuxiliaryInterfaceInfo.InterfaceName:
                        infos.Add(new NetworkAuxiliaryInterfaceInfo(child));
                        break;
                    default:
                        infos.Add(new NetworkEthernetInterfaceInfo(child));
                        break;
                }
            }
            return infos;
        }

        private void RefreshBacnetInformation()
        {
            m_DeviceInstance = ReadBacnetLocalDeviceInstance();
        }

        private int ReadBacnetLocalDeviceInstance()
        {
            int deviceInstance = -1;
            GenericGetRequest platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = "services/bacnet/local/objects/devices/4194303"; // DEVICE_WILD_CARD
            try
            {
                var platformResp = SendRequest(platformReq);
                var node = JObject.Parse(platformResp.Content);
                // Any failure in the request, the parse or this cast leaves the result at -1.
                deviceInstance = (int)node.SelectToken("object-identifier.object-instance");
            }
            catch
            {
                // device instance remains unknown
            }
            return deviceInstance;
        }

        public void RefreshExtensionInformation()
        {
            // The list is cleared in place, so a reference returned earlier by DeviceExtensions
            // shows the new contents, refilled by exactly one of the two branches.
            m_DeviceExtensions.Clear();

            if (IsExtensionsServiceExists())
            {
                RefreshExtensionsInformation();
            }
            else
            {
                RefreshHardwareIOExtensionInformation();
            }
        }

        /// <summary>
        /// The service counts as present whenever the request does not throw; the response itself
        /// is not examined.
        /// </summary>
        private bool IsExtensionsServiceExists()
        {
            GenericGetRequest platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = "services/extensions/discover-job";
            try
            {
                SendRequest(platformReq);
            }
            catch
            {
                return false;
            }
            return true;
        }

        private void RefreshExtensionsInformation()
        {
            var platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = "services/extensions/extensions";

            try
            {
                var platformResp = SendRequest(platformReq);
                var node = JObject.Parse(platformResp.Content);
                foreach (JProperty properties in node.Properties())
                {
                    // Each top-level property value is one extension. A failure part way through
                    // keeps the extensions already added.
                    m_DeviceExtensions.Add(new ModuleExtensionInfo(properties.Value));
                }
            }
            catch
            {
                // extensions information is not available
            }
        }

        private void RefreshHardwareIOExtensionInformation()
        {
            var platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = "services/hardware-io";
            try
            {
                var platformResp = SendRequest(platformReq);
                var node = (JObject)JObject.Parse(platformResp.Content).SelectToken("modules");
                if (node != null)
                {
                    foreach (JProperty properties in node.Properties())
                    {
                        // Only modules reporting online are added. A missing online flag throws
                        // and ends the loop, keeping the modules added so far.
                        JToken moduleNode = node.GetValue(properties.Name);
                        if ((bool)moduleNode.SelectToken("online"))
                        {
                            m_DeviceExtensions.Add(new IOModuleExtensionInfo(moduleNode));
                        }
                    }
                }
            }
            catch
            {
                // i/o extensions are not supported on this platform
            }
        }

        /// <summary>
        /// The job id returned by StartDiscoverExtensions is not kept; IsDiscoveringExtensions
        /// looks the job up again.
        /// </summary>
        public void DiscoverExtensions()
        {
            if (IsExtensionsServiceExists())
            {
                StartDiscoverExtensions("services/extensions/discover");
            }
            else
            {
                StartDiscoverExtensions("services/hardware-io/discover");
            }
        }

        private int GetDiscoverExtensionsJob()
        {
            // The service probe is repeated on each call, adding one request.
            if (IsExtensionsServiceExists())
            {
                return GetDiscoverExtensionsJob("services/extensions/discover-job");
            }
            return GetDiscoverExtensionsJob("services/hardware-io/discover-job");
        }

        private int GetDiscoverExtensionsJob(string discoverJobPath)
        {
            var platformReq = new GenericGetRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = discoverJobPath;
            try
            {
                var platformResp = SendRequest(platformReq);
                var node = JObject.Parse(platformResp.Content);
                // The job id is read from $value; a missing value or failed request yields
                // InvalidJobId.
                return (int)node.SelectToken("$value");
            }
            catch
            {
                // return invalid job id if service is not supported.
                return InvalidJobId;
            }
        }

        private int StartDiscoverExtensions(string discoveryPath)
        {
            var platformReq = new GenericPostRequest();
            platformReq.ApiVersions = new uint[] { 2 };
            platformReq.ResourcePath = discoveryPath;
            try
            {
                var platformResp = SendRequest(platformReq);
                var node = JObject.Parse(platformResp.Content);
                // The started job's id is read from job in the POST response.
                return (int)node.SelectToken("job");
            }
            catch
            {
                // return invalid job id if service is not supported.
                return InvalidJobId;
            }
        }

        public bool IsDiscoveringExtensions()
        {
            // A check can send up to three requests: the probe, the job lookup and the job status.
            int jobId = GetDiscoverExtensionsJob();
            if (jobId == InvalidJobId)
            {
                return false;
            }

            return IsJobRunning(jobId);
        }

        private bool IsJobRunning(int job)
        {
            var request = new GenericGetRequest();
            request.ApiVersions = new uint[] { 2 };
            request.ResourcePath = $"services/jobs/jobs/{job}";

            try
            {
                var response = SendRequest(request);
                var node = JObject.Parse(response.Content);
                string status = (string)node.SelectToken("status");

                // Only the status Running, in any case, counts as running; any other status or a
                // missing one returns false.
                return string.Equals(status, "Running", StringComparison.InvariantCultureIgnoreCase);
            }
            catch
            {
                // Job does not exists
                return false;
            }
        }

        public void RefreshPackageInformation()
        {
            GenericGetRequest appReq = new GenericGetRequest();
            appReq.ApiVersions = new uint[] { 2 };
            appReq.ResourcePath = "services/packages";
            var appResp = SendRequest(appReq);
            var node = JObject.Parse(appResp.Content);

            m_InstalledPackages = GetInstalledPackagesFromJson(node);
        }

        private List<PackageInfo> GetInstalledPackagesFromJson(JToken localRepoNode)
        {
            List<PackageInfo> infos = new List<PackageInfo>();
            foreach (JProperty packageNode in ((JObject)localRepoNode.SelectToken("packages")).Properties())
            {
                // some bundle package are not installed and do not have a version
                if (packageNode.Value.SelectToken("version") != null)
                {
                    // Of the entries that have a version, only those whose status is installed are
                    // kept.
                    PackageInfo info = new PackageInfo((JObject)packageNode.Value);
                    if (info.Installed)
                    {
                        infos.Add(info);
                    }
                }
            }
            return infos;
        }

        #region IDeviceInformationService Members

        public void RebootDevice()
        {
            var request = new GenericPostRequest();
            request.ApiVersions = new uint[] { 2 };
            request.ResourcePath = "services/platform/reboot";
            try
            {
                this.SendRequest(request);
            }
            catch (Exception ex)
            {
                // Any failure is wrapped with a fixed message, keeping the original as the inner
                // exception.
                throw new Exception("Unable to reboot the device.", ex);
            }
        }

        #endregion
    }
}
