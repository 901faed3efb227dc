/*
 * Describes requests to remote BACnet devices as classes whose attributes give the HTTP method, a
 * resource path with braced placeholders matching property names, a timeout and API version 1,
 * while the properties carry the values. The multiple-property read and write post an XML string
 * body to a per-device path. The single-property read and write address one object property by
 * object type, instance and property identifier.
 */
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V1.Bacnet
{
    [Method(Method.POST)]
    [Body("PropertyReferencesXml", BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/remote/devices/{DeviceInstance}/objects/read-property-multiple?encode=xml")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestReadRemotePropertyMultipleRequest
    {
        public int DeviceInstance { get; set; }

        public string PropertyReferencesXml { get; set; }

        public int TimeOut { get; set; }

        /// <summary>
        /// Neither multiple-property constructor sets TimeOut, so it stays at the int default of 0,
        /// while the single-property classes start it at -1.
        /// </summary>
        public RestReadRemotePropertyMultipleRequest()
        {
        }
    }

    [Method(Method.GET)]
    [ResourcePath("protocols/bacnet/remote/devices/{DeviceInstance}/objects/{ObjectType}/{ObjectInstance}/properties/{Property}?ArrayIndex={PropArrayIndex}")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestReadRemoteObjectPropertyRequest
    {
        public int DeviceInstance { get; set; }
        public global::Braretix.Network.Data.Bacnet.ObjectType ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public global::Braretix.Network.Data.Bacnet.PropertyIdentifier Property { get; set; }
        /// <summary>
        /// The array index travels as an ArrayIndex query value here, whereas the local
        /// RestReadObjectPropertyRequest puts it in the path.
        /// </summary>
        public int PropArrayIndex { get; set; }

        public int TimeOut { get; set; }

        public RestReadRemoteObjectPropertyRequest()
        {
            TimeOut = -1;
        }
    }

    [Method(Method.POST)]
    [Body("PropertyReferencesXml", BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/remote/devices/{DeviceInstance}/objects/write-property-multiple?encode=xml")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestWriteRemotePropertyMultipleRequest
    {
        public int DeviceInstance { get; set; }

        public string PropertyReferencesXml { get; set; }

        public int TimeOut { get; set; }

        public RestWriteRemotePropertyMultipleRequest()
        {
        }
    }

    /// <summary>
    /// Priority and PropArrayIndex are sent as named parameters rather than in the path, the value
    /// comes from Data through the File attribute, and the path asks for binary encoding.
    /// </summary>
    [Method(Method.POST)]
    [Parameter("priority", "{Priority}")]
    [Parameter("ArrayIndex", "{PropArrayIndex}")]
    [File("NULL", "NULL", "{Data}")]
    [TimeOut("{TimeOut}")]
    [ResourcePath("protocols/bacnet/remote/devices/{DeviceInstance}/objects/{ObjectType}/{ObjectInstance}/properties/{Property}?encode=bin")]
    [ApiVersion(1)]
    public class RestWriteRemoteObjectPropertyRequest
    {
        public int DeviceInstance { get; set; }
        public object Data { get; set; }
        public int Priority { get; set; }
        public global::Braretix.Network.Data.Bacnet.ObjectType ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public global::Braretix.Network.Data.Bacnet.PropertyIdentifier Property { get; set; }
        public int PropArrayIndex { get; set; }

        public int TimeOut { get; set; }

        public RestWriteRemoteObjectPropertyRequest()
        {
            TimeOut = -1;
        }
    }
}
