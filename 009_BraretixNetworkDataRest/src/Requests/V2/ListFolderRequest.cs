using System;
using System.IO;
using System.Net;
using Braretix.Network.Data.Rest.Attributes;
using Newtonsoft.Json;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V2
{
    [Braretix.Network.Data.Rest.Attributes.Method(Method.GET)]
    [Braretix.Network.Data.Rest.Attributes.ResourcePath("{ServicePath}/files/{Path}")]
    [Braretix.Network.Data.Rest.Attributes.Parameter("content", "list")]
    [Braretix.Network.Data.Rest.Attributes.TimeOut("{TimeOut}")]
    [Braretix.Network.Data.Rest.Attributes.SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Braretix.Network.Data.Rest.Attributes.ApiVersion(2)]
    public class ListFolderRequest
    {
        /// <summary>
        /// Gets the service's path.
        /// </summary>
        public string ServicePath { get; }

        /// <summary>
        /// Gets or sets the folder's path.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the optional timeout.
        /// </summary>
        /// <value>The timeout.</value>
        public int TimeOut { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ListFolderRequest" /> class.
        /// </summary>
        /// <param name="servicePath">The service's path.</param>
        public ListFolderRequest(string servicePath)
        {
            // Trailing slashes are trimmed so "{ServicePath}/files/{Path}" does not get a double
            // slash. A null servicePath throws, and a TimeOut of -1 means no explicit timeout.
            ServicePath = servicePath.TrimEnd('/');
            TimeOut = -1;
        }
    }
}
