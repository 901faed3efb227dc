using RestSharp;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>   Rest request with versions.  </summary>
    public class RestRequestWithVersions : RestRequest
    {
        /// <summary> Gets the API versions.  </summary>
        /// <value> The API versions.  </value>
        public uint[] ApiVersions { get; set; }
    }
}
