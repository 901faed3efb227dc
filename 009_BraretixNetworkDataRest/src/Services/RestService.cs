/*
 * Base class for services that send REST requests through the RestCommunicationService on the
 * owner's root object. Before each send, GetRequestParameters resolves the base URL and remote API
 * versions in three layers, each overriding the last: the root's RestCommunicationService, the
 * owner's ProxyRestCommunicationService, then this service's own BaseUrl and RemoteApiVersions.
 * The SendGetRequest overloads first wrap a resource path in a GenericGetRequest, optionally with
 * API versions, and every send passes the resolved values along with the request.
 */
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Services;

namespace Braretix.Network.Data.Rest.Services
{
    public abstract class RestService : IRestService, IService
    {
        /// <summary>
        /// Set once by the constructor; it locates both the root communication service and the
        /// proxy service.
        /// </summary>
        private INetworkObject m_Owner;

        /// <summary>
        /// Null means this service sets no versions of its own, leaving the choice to the
        /// communication services.
        /// </summary>
        private uint[] m_RemoteApiVersions;

        public INetworkObject Owner
        {
            get
            {
                return m_Owner;
            }
        }

        public string BaseUrl
        {
            get
            {
                return m_BaseUrl;
            }
            set
            {
                // Null is stored as empty, so the getter never returns null; an empty value means
                // no override.
                m_BaseUrl = value ?? string.Empty;
            }
        }

        public uint[] RemoteApiVersions
        {
            get
            {
                return m_RemoteApiVersions;
            }
            set
            {
                m_RemoteApiVersions = value;
            }
        }

        private string m_BaseUrl = string.Empty;

        protected RestService(INetworkObject owner)
        {
            m_Owner = owner;
        }

        private void GetRequestParameters(out string baseUrl, out uint[] remoteApiVersions)
        {
            baseUrl = string.Empty;
            remoteApiVersions = null;

            // parameter from RestCommunicationService service
            RestCommunicationService rootCommunication = Owner.GetRoot().GetService<RestCommunicationService>();
            if (rootCommunication != null)
            {
                baseUrl = rootCommunication.BaseUrl;
                remoteApiVersions = rootCommunication.RemoteApiVersions;
            }

            // parameter from ProxyRestCommunicationService service
            ProxyRestCommunicationService proxyCommunication = Owner.GetService<ProxyRestCommunicationService>();
            if (proxyCommunication != null)
            {
                baseUrl = proxyCommunication.BaseUrl;
                remoteApiVersions = proxyCommunication.RemoteApiVersions;
            }

            // parameter from the service
            if (!string.IsNullOrEmpty(BaseUrl))
            {
                baseUrl = BaseUrl;
            }
            // Any non-null array overrides, including an empty one.
            if (RemoteApiVersions != null)
            {
                remoteApiVersions = this.RemoteApiVersions;
            }
        }

        #region IRestService Members

        public virtual RestSharp.IRestResponse<T>SendRequest<T>(object resourceRequest) where T : new()
        {
            string baseUrl = null;
            uint[] remoteApiVersions = null;
            GetRequestParameters(out baseUrl, out remoteApiVersions);

            // Whichever layer supplied the parameters, the send always goes through the root's
            // RestCommunicationService.
            return Owner.GetRoot().GetService<RestCommunicationService>().SendRequest<T>(resourceRequest, baseUrl, remoteApiVersions);
        }

        public virtual RestSharp.IRestResponse SendRequest(object resourceRequest)
        {
            string baseUrl = null;
            uint[] remoteApiVersions = null;
            GetRequestParameters(out baseUrl, out remoteApiVersions);

            return Owner.GetRoot().GetService<RestCommunicationService>().SendRequest(resourceRequest, baseUrl, remoteApiVersions);
        }

        public virtual RestSharp.IRestResponse<T> SendGetRequest<T>(string resourcePath) where T : new()
        {
            var restRequest = new GenericGetRequest();
            restRequest.ResourcePath = resourcePath;

            string baseUrl = null;
            uint[] remoteApiVersions = null;
            GetRequestParameters(out baseUrl, out remoteApiVersions);

            return Owner.GetRoot().GetService<RestCommunicationService>().SendRequest<T>(restRequest, baseUrl, remoteApiVersions);
        }

        public virtual RestSharp.IRestResponse<T> SendGetRequest<T>(string resourcePath, uint apiVersion) where T : new()
        {
            var restRequest = new GenericGetRequest();
            // A single version is wrapped in a one-element array, matching the array overload.
            restRequest.ApiVersions = new uint[] { apiVersion };
            restRequest.ResourcePath = resourcePath;

            string baseUrl = null;
            uint[] remoteApiVersions = null;
            GetRequestParameters(out baseUrl, out remoteApiVersions);

            return Owner.GetRoot().GetService<RestCommunicationService>().SendRequest<T>(restRequest, baseUrl, remoteApiVersions);
        }

        public virtual RestSharp.IRestResponse<T> SendGetRequest<T>(string resourcePath, uint[] apiVersions) where T : new()
        {
            var restRequest = new GenericGetRequest();
            restRequest.ApiVersions = apiVersions;
            restRequest.ResourcePath = resourcePath;

            string baseUrl = null;
            uint[] remoteApiVersions = null;
            GetRequestParameters(out baseUrl, out remoteApiVersions);

            return Owner.GetRoot().GetService<RestCommunicationService>().SendRequest<T>(restRequest, baseUrl, remoteApiVersions);
        }
        #endregion
    }
}
