/*
 * Describes a POST that writes one property of a local BACnet object. Its attributes fill the
 * resource path from the object type, instance, property and array index, add Priority as a
 * parameter, take the timeout from TimeOut and send Data as the file part. TimeOut starts at -1.
 */
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Rest.Attributes;

namespace Braretix.Network.Data.Rest.Requests
{
    [ResourcePath("protocols/bacnet/local/objects/{ObjectType}/{ObjectInstance}/properties/{Property}/{PropArrayIndex}")]
    [Method(RestSharp.Method.POST)]
    [Parameter("priority", "{Priority}")]
    [TimeOut("{TimeOut}")]
    [File("NULL", "NULL", "{Data}")]
    public class WriteObjectPropertyRequest
    {
        public object Data { get; set; }
        public int Priority { get; set; }

        public ObjectType ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public PropertyIdentifier Property { get; set; }
        public int PropArrayIndex { get; set; }
        public int TimeOut { get; set; }

        public WriteObjectPropertyRequest()
        {
            TimeOut = -1;
        }
    }
}
