using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;
using NLog;
using RestSharp;
using System;
using System.Linq;

namespace Braretix.Network.Data.Rest.Services
{
    /// <summary>
    /// Communication service that can be attached to a device and will route the communications through a host communication service.
    /// </summary>
    public class ProxyRestCommunicationService : IRestCommunicationService
    {
        #region Fields

        private INetworkObject m_Owner;
        private string m_BaseUrl;
        private uint[] m_RemoteApiVersions;
        private NLog.Logger m_Log;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the object that owns this service.
        /// </summary>
        public INetworkObject Owner
        {
            get { return m_Owner; }
        }

        /// <summary>
        /// Base URL of communications for this device.
        /// </summary>
        public string BaseUrl
        {
            get { return m_BaseUrl; }
        }

        /// <summary>
        /// API versions supported by this device, or null for those of the host.
        /// </summary>
        public uint[] RemoteApiVersions
        {
            get { return m_RemoteApiVersions; }
        }

        /// <summary>
        /// Gets a Boolean value that indicates whether the service is opened.
        /// </summary>
        public bool IsOpen
        {
            get
            {
                // The host is the root of the owner's tree and must have a
                // RestCommunicationService registered; otherwise this throws
                // NullReferenceException.
                RestCommunicationService communicationService = this.Owner.GetRoot().GetService<RestCommunicationService>();
                return communicationService.IsOpen;
            }
        }

        /// <summary>
        /// A REST connection is always enabled for communication; whether it is open is told by IsOpen.
        /// </summary>
        public bool IsEnabledForCommunication => true;

        /// <summary>
        /// The host's connection sends this device's requests, so its handler is the one used.
        /// </summary>
        public IRestRequestErrorHandler RequestErrorHandler
        {
            get { return this.Owner.GetRoot().GetService<RestCommunicationService>().RequestErrorHandler; }
            set { this.Owner.GetRoot().GetService<RestCommunicationService>().RequestErrorHandler = value; }
        }

        /// <summary>
        /// Gets a text supposed to display the type of connection and target that is managed by this service, for display purposes.
        /// </summary>
        public string ConnectionDisplayName
        {
            get
            {
                RestCommunicationService communicationService = this.Owner.GetRoot().GetService<RestCommunicationService>();
                return communicationService.ConnectionDisplayName;
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the connection state has changed.
        /// </summary>
        public event IConnectionService.ConnectionStateChangedEventHandler ConnectionStateChanged;

        #endregion

        /// <summary>
        /// Initializes a new instance of the ProxyRestCommunicationService class.
        /// </summary>
        /// <param name="owner">Device owner of the service instance.</param>
        /// <param name="baseUrl">Base URL for communication with the device (ex: "http://192.168.1.10/networkservices/").</param>
        public ProxyRestCommunicationService(INetworkObject owner, string baseUrl)
        {
            m_Owner = owner;
            m_BaseUrl = baseUrl;
            m_Log = LogManager.GetLogger("Network.Rest");
        }

        /// <summary>
        /// Initializes a new instance of the ProxyRestCommunicationService class.
        /// </summary>
        /// <param name="owner">Device owner of the service instance.</param>
        /// <param name="baseUrl">Base URL for communication with the device (ex: "v1/networkservices/").</param>
        /// <param name="remoteApiVersions">API versions supported by the device.</param>
        public ProxyRestCommunicationService(INetworkObject owner, string baseUrl, uint[] remoteApiVersions)
            : this(owner, baseUrl)
        {
            m_RemoteApiVersions = remoteApiVersions;
        }

        /// <summary>
        /// Send a server request and convert response.
        /// </summary>
        /// <typeparam name="T">Response resource type.</typeparam>
        /// <param name="resourceRequest">Request (as a decorated class).</param>
        /// <returns>Server response.</returns>
        public IRestResponse<T> SendRequest<T>(object resourceRequest) where T : new()
        {
            RestCommunicationService communicationService = this.Owner.GetRoot().GetService<RestCommunicationService>();
            // The host's connection sends the request against this device's base URL, so several
            // proxied devices share one connection.
            return communicationService.SendRequest<T>(resourceRequest, this.BaseUrl, this.RemoteApiVersions);
        }

        /// <summary>
        /// Sends a server request for the given resource path and convert response.
        /// </summary>
        /// <typeparam name="T">Response resource type.</typeparam>
        /// <param name="resourcePath">Request resource path (relative to the base URL).</param>
        /// <returns>Server response.</returns>
        public IRestResponse<T> SendGetRequest<T>(string resourcePath) where T : new()
        {
            RestCommunicationService communicationService = this.Owner.GetRoot().GetService<RestCommunicationService>();

            GenericGetRequest request = new GenericGetRequest();
            // The full URL is built here and sent without a base URL override, so resourcePath is
            // appended to BaseUrl as given, with no separator added.
            request.ResourcePath = BaseUrl + resourcePath;

            return communicationService.SendRequest<T>(request, string.Empty, this.RemoteApiVersions);
        }

        /// <summary>
        /// Sends a server request for the given resource path and API version and convert response.
        /// </summary>
        /// <typeparam name="T">Response resource type.</typeparam>
        /// <param name="resourcePath">Request resource path (relative to the base URL).</param>
        /// <param name="apiVersion">API version of the resource path.</param>
        /// <returns>Server response.</returns>
        public IRestResponse<T> SendGetRequest<T>(string resourcePath, uint apiVersion) where T : new()
        {
            GenericGetRequest request = new GenericGetRequest();
            request.ResourcePath = resourcePath;
            request.ApiVersions = new uint[] { apiVersion };

            return SendRequest<T>(request);
        }

        /// <summary>
        /// Send a request without any response decoding. Mostly used to send complex request that will not map directly with the response.
        /// </summary>
        /// <param name="resourceRequest">Request (as a decorated class).</param>
        /// <returns>Server (raw) response.</returns>
        public IRestResponse SendRequest(object resourceRequest)
        {
            RestCommunicationService communicationService = this.Owner.GetRoot().GetService<RestCommunicationService>();
            return communicationService.SendRequest(resourceRequest, this.BaseUrl, this.RemoteApiVersions);
        }

        /// <summary>
        /// Closes the connection used by the communication service.
        /// </summary>
        public void CloseConnection()
        {
            // The rest proxy cannot close the connection.
        }

        /// <summary>
        /// Notifies from outside of the state of the connection, for implementations where the connection is made and monitored from outside.
        /// </summary>
        /// <param name="e">Event arguments that contain the new connection state and the service that changed it.</param>
        public virtual void NotifyConnectionStateChanged(ConnectionStateChangedEventArgs e)
        {
            // Raised only on this proxy's own event; the host service's listeners are not
            // notified.
            OnConnectionStateChanged(e);
        }

        /// <summary>
        /// Raises the ConnectionStateChanged event.
        /// </summary>
        /// <param name="e">Event arguments that contain the new connection state and the service that changed it.</param>
        protected virtual void OnConnectionStateChanged(ConnectionStateChangedEventArgs e)
        {
            // Copying the handler to a local first would avoid a race with an unsubscribe between
            // the null check and the call.
            if (ConnectionStateChanged != null)
                ConnectionStateChanged(this, e);
        }
    }
}
