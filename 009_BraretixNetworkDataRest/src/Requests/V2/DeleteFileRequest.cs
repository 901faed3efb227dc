using System;
using System.IO;
using System.Net;
using Braretix.Network.Data.Rest.Attributes;
using Newtonsoft.Json;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V2
{
    [Braretix.Network.Data.Rest.Attributes.Method(Method.DELETE)]
    [Braretix.Network.Data.Rest.Attributes.ResourcePath("{ServicePath}/files/{Path}")]
    [Braretix.Network.Data.Rest.Attributes.SupportedHttpStatusCode(HttpStatusCode.NotFound)]
    [Braretix.Network.Data.Rest.Attributes.TimeOut("{TimeOut}")]
    [Braretix.Network.Data.Rest.Attributes.ApiVersion(2)]
    public class DeleteFileRequest
    {
        /// <summary>
        /// Gets the service's path.
        /// </summary>
        public string ServicePath { get; }

        /// <summary>
        /// Gets or sets the file's path.
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the optional timeout.
        /// </summary>
        /// <value>The timeout.</value>
        public int TimeOut { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DeleteFileRequest" /> class.
        /// </summary>
        /// <param name="servicePath">The service's path.</param>
        public DeleteFileRequest(string servicePath)
        {
            // Trailing slashes are trimmed so the path template does not produce a double slash.
            // For example, "svc/" gives "svc/files/{Path}". A null servicePath throws.
            ServicePath = servicePath.TrimEnd('/');
            TimeOut = -1;
        }
    }
}
