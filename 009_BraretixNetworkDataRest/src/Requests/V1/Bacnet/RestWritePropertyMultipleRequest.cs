/*
 * Models requests to the local BACnet device as classes whose attributes set the HTTP method,
 * resource path, body or file content and API version, with braced placeholders matching property
 * names. The multiple-property read and write post XML in PropertyReferencesXml. The
 * single-property read and write address an object property by type, instance, property and array
 * index in the path. One class posts Data to a numbered private service, and one posts to a
 * management path built from a reinitialization state.
 */
using Braretix.Network.Data.Rest.Attributes;
using Braretix.Network.Data.Rest.Enumerations;
using RestSharp;

namespace Braretix.Network.Data.Rest.Requests.V1.Bacnet
{
    [Method(Method.POST)]
    [Body("PropertyReferencesXml", BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/local/objects/write-property-multiple")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestWritePropertyMultipleRequest
    {
        public string PropertyReferencesXml { get; set; }

        public int TimeOut { get; set; }

        /// <summary>
        /// No TimeOut is set here, so it stays 0, unlike the -1 start of the single-property
        /// classes.
        /// </summary>
        public RestWritePropertyMultipleRequest()
        {
        }
    }

    [Method(Method.POST)]
    [Body("PropertyReferencesXml", BodyType.XmlString)]
    [ResourcePath("protocols/bacnet/local/objects/read-property-multiple?encode=xml")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestReadPropertyMultipleRequest
    {
        public string PropertyReferencesXml { get; set; }

        public int TimeOut { get; set; }

        public RestReadPropertyMultipleRequest()
        {
        }
    }

    [Method(Method.POST)]
    [ResourcePath("protocols/bacnet/local/private-services/{PrivateService}")]
    [File("NULL", "NULL", "{Data}")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestSendPrivateDataRequest
    {
        public object Data { get; set; }
        public int PrivateService { get; set; }

        public int TimeOut { get; set; }

        public RestSendPrivateDataRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Only Priority is a named parameter, while the array index is a path segment here.
    /// </summary>
    [Method(Method.POST)]
    [Parameter("priority", "{Priority}")]
    [File("NULL", "NULL", "{Data}")]
    [TimeOut("{TimeOut}")]
    [ResourcePath("protocols/bacnet/local/objects/{ObjectType}/{ObjectInstance}/properties/{Property}/{PropArrayIndex}")]
    [ApiVersion(1)]
    public class RestWriteObjectPropertyRequest
    {
        public object Data { get; set; }
        public int Priority { get; set; }
        public global::Braretix.Network.Data.Bacnet.ObjectType ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public global::Braretix.Network.Data.Bacnet.PropertyIdentifier Property { get; set; }
        public int PropArrayIndex { get; set; }

        public int TimeOut { get; set; }

        public RestWriteObjectPropertyRequest()
        {
            TimeOut = -1;
        }
    }

    /// <summary>
    /// Request local device management
    /// </summary>
    [Method(Method.POST)]
    [ResourcePath("protocols/bacnet/local/management/{FormattedState}")]
    [ApiVersion(1)]
    public class RestDeviceManagementRequest
    {
        /// <summary>
        /// FormattedState lowers only the first character of this enum's name, so a member named
        /// AbcDef yields abcDef for the path segment, and an undefined value prints as digits,
        /// which pass through unchanged.
        /// </summary>
        public global::Braretix.Network.Data.Bacnet.ReinitializationState State { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// State name with the first character in minuscule.
        /// </summary>
        public string FormattedState => char.ToLowerInvariant(State.ToString()[0]) + State.ToString().Substring(1);
    }

    [Method(Method.GET)]
    [ResourcePath("protocols/bacnet/local/objects/{ObjectType}/{ObjectInstance}/properties/{Property}/{PropArrayIndex}?encode=bin")]
    [TimeOut("{TimeOut}")]
    [ApiVersion(1)]
    public class RestReadObjectPropertyRequest
    {
        public global::Braretix.Network.Data.Bacnet.ObjectType ObjectType { get; set; }
        public int ObjectInstance { get; set; }
        public global::Braretix.Network.Data.Bacnet.PropertyIdentifier Property { get; set; }
        public int PropArrayIndex { get; set; }

        public int TimeOut { get; set; }

        public RestReadObjectPropertyRequest()
        {
            TimeOut = -1;
            // PropArrayIndex forms its own path segment, so a read that never sets it puts -1
            // there, while RestWriteObjectPropertyRequest leaves it at 0.
            PropArrayIndex = -1;
        }
    }
}
