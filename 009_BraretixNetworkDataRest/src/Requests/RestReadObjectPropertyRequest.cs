/*
 * Describes a GET for one BACnet object property, read in binary encoding; RestBacnetService fills
 * each property and decodes the response bytes with AsnDecoder.
 */
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [ResourcePath("protocols/bacnet/local/objects/{ObjectType}/{ObjectInstance}/properties/{Property}/{PropArrayIndex}?encode=bin")]
    [Method(RestSharp.Method.GET)]
    [TimeOut("{TimeOut}")]
    public class RestReadObjectPropertyRequest
    {
        public ObjectType ObjectType { get; set; }

        public int ObjectInstance { get; set; }

        public PropertyIdentifier Property { get; set; }

        public int PropArrayIndex { get; set; }

        public int TimeOut { get; set; }

        public RestReadObjectPropertyRequest()
        {
            // These defaults match the -1 that RestBacnetService passes when a caller gives no
            // time out or array index.
            TimeOut = -1;
            PropArrayIndex = -1;
        }
    }
}
