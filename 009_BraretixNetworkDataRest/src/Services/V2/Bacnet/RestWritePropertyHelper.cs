/*
 * Writes BACnet property values through the device's REST communication service in one
 * write-property-multiple call pinned to API version 2. The target is either local objects or
 * objects of a remote device given by instance number. Each tuple holds the property reference,
 * the write priority and the value. The value is ASN-encoded and sent as Base64 inside a JSON
 * body.
 */
using System;
using System.Collections.Generic;

using Braretix.Network.Data;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Shared.Json;
using Newtonsoft.Json.Linq;
using Braretix.Network.Data.Rest;

namespace Braretix.Network.Data.Rest.Services.V2.Bacnet
{
    public class RestWritePropertyHelper
    {
        public IDevice Device { get; }

        /// <summary>
        /// Zero or a negative value leaves the request's own timeout in place. Only positive values
        /// are copied onto each request.
        /// </summary>
        public int NetworkTimeOut { get; set; } = 0;

        public RestWritePropertyHelper(IDevice device)
        {
            this.Device = device;
        }

        public void WriteObjectProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var request = BuildRequest(properties);
            // Device must own an IRestCommunicationService. The whole batch goes out in a single
            // request.
            Device.GetService<IRestCommunicationService>().SendRequest(request);
        }

        public void WriteRemoteObjectProperties(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var request = BuildRemoteRequest(deviceInstance, properties);
            Device.GetService<IRestCommunicationService>().SendRequest(request);
        }

        private GenericJsonBodyPostRequest BuildRequest(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var request = new GenericJsonBodyPostRequest();

            request.ResourcePath = "services/bacnet/local/objects/write-property-multiple";
            request.BodyJson = GetPropertyReferencesJson(properties);
            // Pins the request to API version 2 only.
            request.ApiVersions = new uint[] { 2 };
            if (this.NetworkTimeOut > 0)
            {
                request.TimeOut = this.NetworkTimeOut;
            }

            return request;
        }

        private GenericJsonBodyPostRequest BuildRemoteRequest(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var request = new GenericJsonBodyPostRequest();

            // The body matches BuildRequest's; only the path differs, carrying deviceInstance.
            request.ResourcePath = $"services/bacnet/remote/devices/{deviceInstance}/objects/write-property-multiple";
            request.BodyJson = GetPropertyReferencesJson(properties);
            request.ApiVersions = new uint[] { 2 };
            if (this.NetworkTimeOut > 0)
            {
                request.TimeOut = this.NetworkTimeOut;
            }

            return request;
        }

        private string GetPropertyReferencesJson(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var root = new JObject();
            // Body shape: {"encode":"asn","property-references":[...]}, where each element holds
            // type, instance, property, an optional array-index, an optional priority, and value.
            JsonTools.WriteElementValueFromPath(root, "encode", "asn");
            var prop = (JProperty)JsonTools.CreatePropertyFromPath(root, "property-references");

            var propertyReferences = new JArray();
            foreach (var property in properties)
            {
                var propReference = new JObject();
                propReference.Add("type", new JValue(property.Item1.ObjectIdentifier.ObjectType.ToString()));
                propReference.Add("instance", new JValue((long)property.Item1.ObjectIdentifier.InstanceId));
                propReference.Add("property", new JValue(property.Item1.PropertyIdentifier.ToString()));
                // -1 marks an absent array index or priority, and that key is then left out.
                // Example: index -1 with priority 8 yields a reference with "priority": 8 and no
                // "array-index".
                if (property.Item1.PropertyArrayIndex != -1)
                {
                    propReference.Add("array-index", new JValue((long)property.Item1.PropertyArrayIndex));
                }
                if (property.Item2 != -1)
                {
                    propReference.Add("priority", new JValue((long)property.Item2));
                }

                // AsnEncoder turns the value into bytes, which are Base64-encoded so they fit in a
                // JSON string.
                var encodedValue = Convert.ToBase64String(AsnEncoder.Encode(property.Item3));
                propReference.Add("value", new JValue(encodedValue));

                propertyReferences.Add(propReference);
            }
            // The array is attached only after every reference is built, so an encoding exception
            // escapes before anything is sent.
            prop.Value = propertyReferences;

            return root.ToString();
        }

    }
}
