using System;
using System.Collections.Generic;
using System.Net;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// Information needed to create a generic REST request.
    /// </summary>
    public class GenericRequestCreationInfo
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GenericRequestCreationInfo"/> class.
        /// </summary>
        /// <param name="method">The method to use for the request.</param>
        /// <param name="apiVersion">The API version to use for the request.</param>
        /// <param name="uri">The URI of the request.</param>
        public GenericRequestCreationInfo(Method method, uint apiVersion, string uri)
        {
            // Headers and SupportedHttpStatusCodes start empty rather than null. The factory hands
            // them to the created request by reference, not as copies.
            Method = method;
            this.ApiVersion = apiVersion;
            Uri = uri;
            // -1 means no explicit timeout. The value is copied unchanged into the generated
            // request.
            Timeout = -1;
        }

        /// <summary>
        /// Gets the headers in the dictionary where the headers are declared.
        /// </summary>
        public Dictionary<string, string> Headers { get; set; } = new Dictionary<string, string>();

        /// <summary>
        /// Gets or sets the method to use for the request.
        /// </summary>
        public Method Method { get; set; }

        /// <summary>
        /// Gets or sets the request name to be used for path in multi mode request.
        /// </summary>
        public string RequestName { get; set; }

        /// <summary>
        /// Gets or sets the timeout.
        /// </summary>
        public int Timeout { get; set; }

        /// <summary>
        /// Gets or sets the API version the operation supports.
        /// </summary>
        public uint ApiVersion { get; set; }

        /// <summary>
        /// Gets or sets the URI of the request.
        /// </summary>
        public string Uri { get; set; }

        /// <summary>
        /// Gets or sets the content of the body to be used in the request.
        /// </summary>
        public IRequestBodyCreationInfo Body { get; set; }

        /// <summary>
        /// Gets the HTTP status codes supported by the service.
        /// </summary>
        public List<HttpStatusCode> SupportedHttpStatusCodes { get; set; } = new List<HttpStatusCode>();
    }
}
