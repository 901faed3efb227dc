/*
 * Base class for database information services. It holds the entry's unique identifier and a base
 * URL normalized from the entry's Href, and it records through ISupportCaching whether the
 * information has been refreshed. Subclasses override RefreshInformation, which does nothing here.
 */
using Braretix.Network.Data.Services;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.IP
{
    /// <summary>
    /// Provides database information for a network object over a REST channel.
    /// </summary>
    public abstract class RestDatabaseInformationService : RestService, IDatabaseInformationService, ISupportCaching
    {
        public string UniqueIdentifier
        {
            get { return m_UniqueIdentifier; }
        }
        private string m_UniqueIdentifier;

        public bool IsRefreshed { get; protected set; }


        public RestDatabaseInformationService(INetworkObject owner) : base(owner)
        { }

        public RestDatabaseInformationService(INetworkObject owner, string uniqueIdentifier) : base(owner)
        {
            m_UniqueIdentifier = uniqueIdentifier;
        }

        public RestDatabaseInformationService(INetworkObject owner, XmlNode dbInfoNode) : base(owner)
        {
            // Uid is optional and leaves UniqueIdentifier null when absent. Href is required and
            // throws when missing.
            var uidNode = dbInfoNode.SelectSingleNode("Uid");
            if(uidNode != null)
                m_UniqueIdentifier = uidNode.InnerText;

            var url = dbInfoNode.SelectSingleNode("Href").InnerText;

            // Fix some device's firmwares returning invalid URL
            url = url.Trim(' ', '/');
            // Example: "/api/rest/v1/devices/7/" trims to "api/rest/v1/devices/7" and loses
            // "api/rest/" to become "v1/devices/7", so the base URL is "v1/devices/7/".
            if (url.StartsWith("api/rest/v"))
            {
                url = url.Remove(0, "api/rest/".Length);
            }

            // Add trailing slash
            this.BaseUrl = url + "/";
        }

        public virtual void RefreshInformation()
        { }

        /// <summary>
        /// Explicit implementation, so only callers holding the ISupportCaching interface can mark
        /// the service refreshed.
        /// </summary>
        void ISupportCaching.SetRefreshed()
        {
            IsRefreshed = true;
        }
    }
}
