/*
 * Describes a DELETE whose path, timeout, API versions, extra headers and accepted status codes
 * are all supplied at run time through its properties.
 */
using System.Collections.Generic;
using System.Net;
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    [ResourcePath("{ResourcePath}")]
    [TimeOut("{TimeOut}")]
    [Method(Method.DELETE)]
    [ApiVersion("{ApiVersions}")]
    [Headers("{Headers}")]
    [SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericDeleteRequest
    {
        public string ResourcePath
        {
            get;
            set;
        }

        public int TimeOut
        {
            get;
            set;
        }

        public uint[] ApiVersions
        {
            get;
            set;
        }

        public Dictionary<string, string> Headers
        {
            get;
            set;
        }

        public List<HttpStatusCode> SupportedHttpStatusCodes
        {
            get;
            set;
        }

        public GenericDeleteRequest()
        {
            // Starts with empty collections, so the factory's header loop adds nothing until
            // callers fill Headers; a null dictionary would also be skipped.
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            // -1 means no explicit timeout; the factory then keeps the request default.
            TimeOut = -1;
        }
    }
}
