using System;
using System.Collections.Generic;
using System.Linq;

using Newtonsoft.Json.Linq;

using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Rest.Services;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Json;
using Braretix.Network.Data.Bacnet.Asn;

namespace Braretix.Network.Data.Rest.Services.V2.Bacnet
{
    /// <summary>
    /// Reads BACnet properties through the controller's read-property-multiple REST endpoint,
    /// asking for ASN-encoded values that are decoded locally.
    /// </summary>
    public class RestReadPropertyHelper : ReadPropertyHelper, IReadRemotePropertyHelper
    {
        /// <summary>
        /// Initializes a new instance of ReadPropertyHelper.
        /// </summary>
        /// <param name="device">Device from which the properties will be read.</param>
        public RestReadPropertyHelper(IDevice device) : base(device)
        {
        }

        /// <summary>
        /// Read multiple properties value using a single multiple read on a remote device.
        /// </summary>
        /// <param name="deviceInstance">The remote device to read.</param>
        /// <param name="bacnetObjectIdentifier">The object id to read.</param>
        /// <param name="properties">The properties to read.</param>
        /// <returns>A dictionary with the result of the read operation.</returns>
        public Dictionary<PropertyIdentifier, object> ReadRemoteObjectProperties(int deviceInstance, ObjectIdentifier bacnetObjectIdentifier, params PropertyIdentifier[] properties)
        {
            var propertyReferences = new List<ObjectPropertyReference>();
            foreach (var property in properties)
            {
                propertyReferences.Add(new ObjectPropertyReference(bacnetObjectIdentifier, property));
            }

            var values = ReadRemoteProperties(deviceInstance, propertyReferences);

            var result = new Dictionary<PropertyIdentifier, object>();
            foreach (var item in values)
            {
                // Keys are reduced to the property identifier. Duplicate identifiers in the input
                // make Add throw.
                result.Add(item.Key.PropertyIdentifier, item.Value);
            }
            return result;
        }

        /// <summary>
        /// Read multiple remote device properties value using a single remote multiple read.
        /// </summary>
        /// <param name="deviceInstance">The remote device to read.</param>
        /// <param name="properties">The properties to read.</param>
        /// <returns>A dictionary containing the object property reference (as key) and the associated value.</returns>
        private Dictionary<ObjectPropertyReference, object> ReadRemoteProperties(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            return GetAnalyzeResult(ReadRemotePropertiesUsingMultipleRead(deviceInstance, properties), properties);
        }

        /// <summary>
        /// Prepare and send the request of the ReadProperty_multiple for the remote device.
        /// </summary>
        /// <param name="deviceInstance">The remote device to read.</param>
        /// <param name="properties">The object property to read.</param>
        /// <returns>The result of the request as a list of key value pair.</returns>
        private Dictionary<ObjectPropertyReference, object> ReadRemotePropertiesUsingMultipleRead(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            var request = BuildRemoteRequest(deviceInstance, properties);
            var response = Device.GetService<IRestCommunicationService>().SendRequest(request);

            // Keys in the result come from the response, not from the request list.
            return DecodeResponse(response, properties.ToList());
        }

        /// <summary>
        /// Create the rest request for read properties on remote devices.
        /// </summary>
        /// <param name="deviceInstance">The remote device to read</param>
        /// <param name="properties">The property references to read.</param>
        /// <returns>The rest request.</returns>
        private GenericJsonBodyPostRequest BuildRemoteRequest(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            var request = new GenericJsonBodyPostRequest();
            request.ResourcePath = string.Format("services/bacnet/remote/devices/{0}/objects/read-property-multiple", deviceInstance);
            request.BodyJson = GetPropertyReferencesJson(properties);
            request.ApiVersions = new uint[] { 2 };

            // Zero or negative keeps the request's default timeout.
            if (NetworkTimeOut > 0 )
                request.TimeOut = NetworkTimeOut;

            return request;
        }



        /// <summary>
        /// Read a property value on a remote device object.
        /// </summary>
        /// <param name="property">property object on the remote device which must be read.</param>
        /// <returns>The property value that was read. Value is set by this read property helper.</returns>
        public object ReadProperty(ObjectPropertyReference property)
        {
            // A single property is still sent as a one-element read-property-multiple request.
            var request = BuildRequest(new ObjectPropertyReference[] { property });
            var response = Device.GetService<IRestCommunicationService>().SendRequest(request);

            return DecodeResponse(response, property);
        }

        /// <summary>
        /// Read multiple properties value using a single multiple read.
        /// </summary>
        /// <param name="properties">The object properties to read.</param>
        /// <returns>A dictionary containing the object property reference (as key) and the associated value.</returns>
        protected override Dictionary<ObjectPropertyReference, object> ReadPropertiesUsingMultipleRead(List<ObjectPropertyReference> properties)
        {
            var request = BuildRequest(properties);
            var response = Device.GetService<IRestCommunicationService>().SendRequest(request);

            return DecodeResponse(response, properties);
        }

        /// <summary>
        /// Create the rest request for read properties.
        /// </summary>
        /// <param name="properties">The property references to read.</param>
        /// <returns>The rest request.</returns>
        private GenericJsonBodyPostRequest BuildRequest(IEnumerable<ObjectPropertyReference> properties)
        {
            var request = new GenericJsonBodyPostRequest();
            request.ResourcePath = "services/bacnet/local/objects/read-property-multiple";
            request.BodyJson = GetPropertyReferencesJson(properties);
            request.ApiVersions = new uint[] { 2 };

            if (NetworkTimeOut > 0)
                request.TimeOut = NetworkTimeOut;

            return request;
        }

        /// <summary>
        /// Gets the JSON of the property references to read on the server.
        /// </summary>
        /// <param name="properties">The object property references.</param>
        /// <returns>Return the list of object to read in json format.</returns>
        private string GetPropertyReferencesJson(IEnumerable<ObjectPropertyReference> properties)
        {
            // Create parameter object.
            var baseElement = new JObject();
            // "asn" asks the server to return each value as base64 ASN encoding, which
            // DecodeReferenceFromJson expects.
            JsonTools.WriteElementValueFromPath(baseElement, "encode", "asn");
            var outputProperty = (JProperty)JsonTools.CreatePropertyFromPath(baseElement, "property-references");

            //Create property list.
            JArray propertyList = new JArray();
            foreach (var property in properties)
            {
                var propertyObject = new JObject();
                propertyObject.Add("type", new JValue(property.ObjectIdentifier.ObjectType.ToString()));
                propertyObject.Add("instance", new JValue(property.ObjectIdentifier.InstanceId));
                propertyObject.Add("property", new JValue(property.PropertyIdentifier.ToString()));
                // -1 means the whole property, so the array-index field is left out of the
                // request.
                if (property.PropertyArrayIndex != -1)
                {
                    propertyObject.Add("array-index", new JValue(property.PropertyArrayIndex));
                }

                propertyList.Add(propertyObject);
            }

            // The list is attached after it is filled. The path helper only created the empty
            // property.
            outputProperty.Value = propertyList;

            // Output.
            return baseElement.ToString();
        }

        /// <summary>
        /// Decodes a response for a single element.
        /// </summary>
        /// <param name="response">Response.</param>
        /// <param name="readProperty">Read property.</param>
        /// <returns>Object if available, null otherwise.</returns>
        private object DecodeResponse(RestSharp.IRestResponse response, ObjectPropertyReference readProperty)
        {
            // This throws if the body is not JSON or has no "results" array.
            var jArray = (JArray)JObject.Parse(response.Content)["results"];

            if (jArray.Count == 0)
                return null;

            // Only the first result is used. An entry that fails to parse gives null, not an
            // exception.
            return DecodeReferenceFromJson((JObject)jArray[0], readProperty.CustomTypeForDecoding)?.Item2;
        }

        /// <summary>
        /// Decodes a response for a multiple element.
        /// </summary>
        /// <param name="response">Response.</param>
        /// <param name="readProperties">Properties.</param>
        /// <returns>Found object.</returns>
        private Dictionary<ObjectPropertyReference, object> DecodeResponse(RestSharp.IRestResponse response, List<ObjectPropertyReference> readProperties)
        {
            var result = new Dictionary<ObjectPropertyReference, object>();

            // Entries that fail to parse are silently skipped, so the dictionary can have fewer
            // keys than were requested. A duplicate reference in the response makes Add throw.
            foreach (JObject jObject in (JArray)JObject.Parse(response.Content)["results"])
            {
                var decodedValue = DecodeReferenceFromJson(jObject);
                if(decodedValue != null)
                {
                    result.Add(decodedValue.Item1, decodedValue.Item2);
                }
            }

            return result;
        }

        /// <summary>
        /// Decodes the reference from json.
        /// </summary>
        /// <param name="propertyReference">Property Reference in json format.</param>
        /// <param name="customTypeForDecoding">Type used to decode the value, or null.</param>
        /// <returns>Object Property Reference.</returns>
        private Tuple<ObjectPropertyReference, object> DecodeReferenceFromJson(JObject propertyReference, Type customTypeForDecoding = null)
        {
            var typeString = (string)propertyReference.SelectToken("type");
            var instanceString = (string)propertyReference.SelectToken("instance");
            var propertyString = (string)propertyReference.SelectToken("property");
            // Missing fields default to "no array index", "no error" and an empty value. The empty
            // value decodes to an empty byte array.
            var arrayIndexString = ((string)propertyReference.SelectToken("array-index")) ?? "-1";
            var errorString = ((string)propertyReference.SelectToken("error")) ?? "0";
            var valueString = ((string)propertyReference.SelectToken("value")) ?? "";

            ObjectType objTypeEnum;
            // Type and property names are matched to the enums case-insensitively. Any unparsable
            // field rejects the whole entry with null.
            if (!Enum.TryParse(typeString, true, out objTypeEnum))
                return null;

            int instanceValue;
            if (!int.TryParse(instanceString, out instanceValue))
                return null;

            PropertyIdentifier propertyEnum;
            if (!Enum.TryParse(propertyString, true, out propertyEnum))
                return null;

            int arrayIndex;
            if (!int.TryParse(arrayIndexString, out arrayIndex))
                return null;

            int errorValue;
            if (!int.TryParse(errorString, out errorValue))
                return null;

            var result = new ObjectPropertyReference(new ObjectIdentifier(objTypeEnum, instanceValue), propertyEnum, arrayIndex);
            byte[] asnEncodedValue;
            object decodedValue;

            // A positive error makes the value an Error object instead of data. If the class or
            // code is not recognised, the Error keeps its defaults.
            if (errorValue > 0)
            {
                var error = new Error();

                ErrorClass errorClass;
                ErrorCode errorCode;

                // Unlike the type and property names, these enum names are matched
                // case-sensitively.
                if (Enum.TryParse((string)propertyReference.SelectToken("error-class"), out errorClass)
                    && Enum.TryParse((string)propertyReference.SelectToken("error-code"), out errorCode))
                {
                    error.ErrorClass.Value = errorClass;
                    error.ErrorCode.Value = errorCode;
                }

                return new Tuple<ObjectPropertyReference, object>(result, error);
            }
            else
            {
                // This throws FormatException on invalid base64.
                asnEncodedValue = Convert.FromBase64String(valueString);

                if (customTypeForDecoding != null)
                {
                    // A caller-supplied type overrides generic decoding. Otherwise the value is
                    // decoded as AnyValue and interpreted according to the object and property.
                    decodedValue = AsnDecoder.Decode(customTypeForDecoding, asnEncodedValue);
                }
                else
                {
                    var anyValue = (AnyValue)AsnDecoder.Decode(typeof(AnyValue), asnEncodedValue);
                    decodedValue = AsnUtils.DecodeAnyValue(result, anyValue);
                }

                return new Tuple<ObjectPropertyReference, object>(result, decodedValue);
            }
        }

    }
}
