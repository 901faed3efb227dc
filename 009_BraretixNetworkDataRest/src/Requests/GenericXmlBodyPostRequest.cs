/*
 * Describes a POST that sends the BodyXml string as a raw application/xml body, with path,
 * timeout, API versions, headers and accepted status codes supplied at run time.
 */
using System.Collections.Generic;
using System.Net;
using RestSharp;
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;


namespace Braretix.Network.Data.Rest.Requests
{
    [Method(Method.POST)]
    [ResourcePath("{ResourcePath}")]
    [TimeOut("{TimeOut}")]
    [Body("BodyXml", BodyType.XmlString)]
    [ApiVersion("{ApiVersions}")]
    [Headers("{Headers}")]
    [SupportedHttpStatusCodes(nameof(SupportedHttpStatusCodes))]
    public class GenericXmlBodyPostRequest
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

        /// <summary>
        /// Sent unchanged as the request body; the factory does no XML serialization of it, and
        /// null becomes a null body value.
        /// </summary>
        public string BodyXml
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

        public GenericXmlBodyPostRequest()
        {
            // Empty rather than null collections, so callers can add headers and status codes
            // straight away.
            Headers = new Dictionary<string, string>();
            SupportedHttpStatusCodes = new List<HttpStatusCode>();
            // -1 leaves the request timeout at its default.
            TimeOut = -1;
        }
    }
}
