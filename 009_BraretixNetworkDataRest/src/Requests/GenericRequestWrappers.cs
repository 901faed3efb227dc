using System.Collections.Generic;
using System.Net;
using Braretix.Network.Data.Rest.Attributes;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests
{
    /// <summary>
    /// <see cref="RequestPart"/>.
    /// </summary>
    public class RequestPart
    {
        /// <summary>
        /// Gets or sets the part name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the file name.
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Gets or sets the content type.
        /// </summary>
        /// <remarks><see href="https://tools.ietf.org/html/rfc7231#section-3.1.1.5"/>.</remarks>
        public string ContentType { get; set; }

        /// <summary>
        /// Gets or sets the data.
        /// </summary>
        public object Data { get; set; }
    }

    /// <summary>
    /// REST API <c>POST</c> request taking content that can include file attachments.
    /// </summary>
    [Attributes.Method(Method.POST)]
    [Attributes.ResourcePath("{ResourcePath}")]
    [Attributes.Parts("{Parts}")]
    [Attributes.TimeOut("{TimeOut}")]
    [Attributes.ApiVersion("{ApiVersions}")]
    [Attributes.Headers("{Headers}")]
    [Attributes.SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericMultiPartPostRequest
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GenericMultiPartPostRequest"/> class.
        /// </summary>
        public GenericMultiPartPostRequest()
        {
            // Collections start non-null so the attribute placeholders always resolve. A TimeOut
            // of -1 means no explicit timeout.
            Parts = new List<RequestPart>();
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            TimeOut = -1;
        }

        /// <summary>
        /// Gets or sets the resource path.
        /// </summary>
        public string ResourcePath { get; set; }
        
        /// <summary>
        /// Gets or sets the time out.
        /// </summary>
        public int TimeOut { get; set; }

        /// <summary>
        /// Gets the supported HTTP status codes.
        /// </summary>
        public List<HttpStatusCode> SupportedHttpStatusCodes { get; set; }

        /// <summary>
        /// Gets or sets the API version(s) needed by the method.
        /// </summary>
        public uint[] ApiVersions { get; set; }

        /// <summary>
        /// Gets the parts that should be included in the body.
        /// </summary>
        public List<RequestPart> Parts { get; set; }

        /// <summary>
        /// Gets the headers.
        /// </summary>
        public Dictionary<string, string> Headers { get; set; }
    }

    /// <summary>
    /// REST API <c>POST</c> request taking JSON-encoded content and returning data in the same format.
    /// </summary>
    [Attributes.Method(Method.POST)]
    [Attributes.ResourcePath("{ResourcePath}")]
    [Attributes.TimeOut("{TimeOut}")]
    [Attributes.Body("BodyJson", Enumerations.BodyType.JsonString)]
    [Attributes.ApiVersion("{ApiVersions}")]
    [Attributes.Headers("{Headers}")]
    [Attributes.SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericJsonBodyPostRequest
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GenericJsonBodyPostRequest" /> class.
        /// </summary>
        public GenericJsonBodyPostRequest()
        {
            // Same defaults as the multipart request: non-null collections and a TimeOut of -1.
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            TimeOut = -1;
        }

        /// <summary>
        /// Gets or sets the resource path.
        /// </summary>
        public string ResourcePath { get; set; }

        /// <summary>
        /// Gets or sets the time out.
        /// </summary>
        public int TimeOut { get; set; }

        /// <summary>
        /// Gets or sets the content of the request body.
        /// </summary>
        public string BodyJson { get; set; }
        
        /// <summary>
        /// The API versions.
        /// </summary>
        public uint[] ApiVersions { get; set; }

        /// <summary>
        /// Gets the headers.
        /// </summary>
        public Dictionary<string, string> Headers { get; set; }

        /// <summary>
        /// Gets the supported HTTP status codes.
        /// </summary>
        public List<HttpStatusCode> SupportedHttpStatusCodes { get; set; }
    }
}
