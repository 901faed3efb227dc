/*
 * Describes a GET whose resource path, timeout, API versions, extra headers and accepted status
 * codes are filled in by the caller before building.
 */
using System.Collections.Generic;
using System.Net;
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;


namespace Braretix.Network.Data.Rest.Requests
{
    [ResourcePath("{ResourcePath}")]
    [TimeOut("{TimeOut}")]
    [Method(Method.GET)]
    [ApiVersion("{ApiVersions}")]
    [Headers("{Headers}")]
    [SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericGetRequest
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

        public GenericGetRequest()
        {
            // Empty collections let callers add entries directly; an empty Headers dictionary adds
            // no headers to the request.
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            // With -1 the factory leaves the request's timeout as it is.
            TimeOut = -1;
        }
    }
}
