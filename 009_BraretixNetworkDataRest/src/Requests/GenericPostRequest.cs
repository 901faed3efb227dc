/*
 * Describes a bodiless POST whose resource path, timeout, API versions, extra headers and accepted
 * status codes come from its properties at build time.
 */
using System.Collections.Generic;
using System.Net;
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    [TimeOut("{TimeOut}")]
    [Method(Method.POST)]
    [ResourcePath("{ResourcePath}")]
    [ApiVersion("{ApiVersions}")]
    [Headers("{Headers}")]
    [SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericPostRequest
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

        public GenericPostRequest()
        {
            // Collections start empty so callers can add headers and status codes without creating
            // them first.
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            // -1 is the marker the factory reads as "no timeout to set".
            TimeOut = -1;
        }
    }
}
