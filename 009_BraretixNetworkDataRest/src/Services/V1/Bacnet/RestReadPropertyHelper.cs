using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Rest.Requests.V1.Bacnet;
using Braretix.Network.Data.Rest.Services;
using RestSharp;

namespace Braretix.Network.Data.Rest.Services.V1.Bacnet
{
    /// <summary>
    /// Implements helper methods used to read properties using REST communications.
    /// </summary>
    public class RestReadPropertyHelper : ReadPropertyHelper, IReadRemotePropertyHelper
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RestReadPropertyHelper" /> class.
        /// </summary>
        /// <param name="device">The device.</param>
        public RestReadPropertyHelper(IDevice device) : base(device)
        {
        }

        /// <summary>
        /// Reads the specified properties using a <see cref="RestReadPropertyMultipleRequest" /> object.
        /// </summary>
        /// <param name="properties">
        /// The properties to read. All of these properties are expected to be part of the same object.
        /// </param>
        /// <returns>
        /// A dictionary that associates each specified property to its read value.
        /// </returns>
        protected override Dictionary<ObjectPropertyReference, object> ReadPropertiesUsingMultipleRead(List<ObjectPropertyReference> properties)
        {
            // All properties are expected to belong to the same object; the request carries them
            // as one XML batch.
            RestReadPropertyMultipleRequest request = BuildRequest(properties);
            // The device must implement INetworkObject, otherwise this cast throws
            // InvalidCastException.
            IRestResponse response = ((INetworkObject) Device).GetService<IRestCommunicationService>().SendRequest(request);

            // The result keys are rebuilt from the response attributes, not taken from the input
            // list. A property the response omits or that fails to parse is simply missing from
            // the dictionary.
            return DecodeResponse(response);
        }

        /// <summary>
        /// Returns a string in the following format:
        /// <code>
        /// <![CDATA[
        /// <PropertyReferences encode="asn">
        ///   <PropertyReference type="AnalogInput" instance="0" property="MinPresValue"/>
        ///   <PropertyReference type="AnalogInput" instance="0" property="PresValue"/>
        ///   <!-- more here -->
        /// </PropertyReferences>
        /// ]]>
        /// </code>
        /// </summary>
        /// <param name="properties">The properties.</param>
        /// <returns>A string.</returns>
        private string GetPropertyReferencesXml(IEnumerable<ObjectPropertyReference> properties)
        {
            StringBuilder builder = new StringBuilder();

            // The writer buffers into the builder and only flushes when disposed, so ToString must
            // run after the using block.
            using (XmlWriter writer = XmlWriter.Create(builder))
            {
                writer.WriteStartElement("PropertyReferences");
                // encode="asn" asks for each value as base64 ASN-encoded AnyValue text, which is
                // the form DecodeReferenceFromXml expects.
                writer.WriteAttributeString("encode", "asn");

                foreach (ObjectPropertyReference reference in properties)
                {
                    WriteReference(writer, reference);
                }

                writer.WriteEndElement();
            }

            return builder.ToString();
        }

        /// <summary>
        /// Builds the <see cref="RestReadPropertyMultipleRequest" /> object that is used to perform the request.
        /// </summary>
        /// <param name="properties">The properties that should be read by this request.</param>
        /// <returns>A <see cref="RestReadPropertyMultipleRequest" /> object.</returns>
        private RestReadPropertyMultipleRequest BuildRequest(List<ObjectPropertyReference> properties)
        {
            RestReadPropertyMultipleRequest request = new RestReadPropertyMultipleRequest();
            request.PropertyReferencesXml = GetPropertyReferencesXml(properties);

            // A timeout of zero or less leaves the request's own default timeout.
            if (NetworkTimeOut > 0)
            {
                request.TimeOut = NetworkTimeOut;
            }

            return request;
        }

        /// <summary>
        /// Writes a reference to the specified XML writer.
        /// </summary>
        /// <param name="writer">The XML writer.</param>
        /// <param name="reference">The reference that should be written.</param>
        private void WriteReference(XmlWriter writer, ObjectPropertyReference reference)
        {
            writer.WriteStartElement("PropertyReference");

            writer.WriteAttributeString("type", reference.ObjectIdentifier.ObjectType.ToString());
            writer.WriteAttributeString("instance", reference.ObjectIdentifier.InstanceId.ToString());
            writer.WriteAttributeString("property", reference.PropertyIdentifier.ToString());

            // -1 means no array index, so the attribute is left out. The decoder maps a missing
            // arrayIndex back to -1, so the keys match in both directions.
            if (reference.PropertyArrayIndex != -1)
            {
                writer.WriteAttributeString("arrayIndex", reference.PropertyArrayIndex.ToString());
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// Decodes a response from the infrastructure.
        /// </summary>
        /// <param name="response">The <see cref="IRestResponse"/> to be decoded .</param>
        /// <returns>The decoded ASN types.</returns>
        private Dictionary<ObjectPropertyReference, object> DecodeResponse(IRestResponse response)
        {
            Dictionary<ObjectPropertyReference, object> result = new Dictionary<ObjectPropertyReference, object>();

            // Only PropertyReference children of a PropertyReferences root are read; other
            // elements are ignored. Content that is not well-formed XML makes XDocument.Parse
            // throw for the whole batch.
            foreach (XElement node in XDocument.Parse(response.Content).Elements("PropertyReferences").Elements("PropertyReference"))
            {
                DecodeReferenceFromXml(node, result);
            }
            return result;
        }

        /// <summary>
        /// Decodes a reference from its XML.
        /// </summary>
        /// <param name="node">The node containing the reference.</param>
        /// <param name="result">
        /// The dictionary containing the results of the property read operation.
        /// </param>
        private void DecodeReferenceFromXml(XElement node, Dictionary<ObjectPropertyReference, object> result)
        {
            string deviceType = (string)node.Attribute("type");
            string deviceInstance = (string)node.Attribute("instance");
            string requestedProperty = (string)node.Attribute("property");
            // These defaults mirror the writer. A missing arrayIndex means -1, and a missing error
            // means 0, which is treated as success.
            string requestedArrayIndex = (string)node.Attribute("arrayIndex") ?? "-1";
            string errorCodeString = (string)node.Attribute("error") ?? "0";
            string bacnetAnyValue = (string)node.Value;

            ObjectType deviceTypeParsed;
            // Enum names parse case-insensitively. If any attribute fails to parse, only this
            // entry is dropped; the rest of the batch still decodes.
            if (!Enum.TryParse(deviceType, true, out deviceTypeParsed))
            {
                return;
            }

            int deviceInstanceParsed;
            if (!int.TryParse(deviceInstance, out deviceInstanceParsed))
            {
                return;
            }

            PropertyIdentifier requestedPropertyParsed;
            if (!Enum.TryParse(requestedProperty, true, out requestedPropertyParsed))
            {
                return;
            }

            int requestedArrayIndexParsed;
            if (!int.TryParse(requestedArrayIndex, out requestedArrayIndexParsed))
            {
                return;
            }

            int errorCode;
            if (!int.TryParse(errorCodeString, out errorCode))
            {
                return;
            }

            ObjectPropertyReference objectPropertyReference = new ObjectPropertyReference(new ObjectIdentifier(deviceTypeParsed, deviceInstanceParsed),
                                                                                                     requestedPropertyParsed,
                                                                                                     requestedArrayIndexParsed);

            // A positive error code stores an Error in place of a value. Its class and code are
            // filled in only when both attributes parse, otherwise the Error keeps its defaults.
            if (errorCode > 0)
            {
                Error value = new Error();
                ErrorClass errorClass;
                ErrorCode givenCode;
                if (Enum.TryParse((string) node.Attribute("errorClass"), out errorClass) &&
                    Enum.TryParse((string) node.Attribute("errorCode"), out givenCode))
                {
                    value.ErrorClass.Value = errorClass;
                    value.ErrorCode.Value = givenCode;
                }
                // Add throws if the response lists the same reference twice.
                result.Add(objectPropertyReference, value);

                return;
            }

            // Decode the AnyValue
            byte[] resultAsBytes = Convert.FromBase64String(bacnetAnyValue);
            // The node text is base64 of an ASN-encoded AnyValue. Text that is not valid base64
            // throws FormatException and fails the whole read.
            AnyValue anyValue = (AnyValue)AsnDecoder.Decode(typeof(AnyValue), resultAsBytes);

            // Depending on the property type, we might need to convert the read value
            // to a more tangible one.
            object convertedValue = AsnUtils.DecodeAnyValue(objectPropertyReference, anyValue);

            result.Add(objectPropertyReference, convertedValue);
        }

        /// <summary>
        /// Unlike the local read, the decoded results are passed through GetAnalyzeResult together
        /// with the requested properties.
        /// </summary>
        private Dictionary<ObjectPropertyReference, object> ReadRemoteProperties(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            return GetAnalyzeResult(ReadRemotePropertiesUsingMultipleRead(deviceInstance, properties)
                , properties);
        }

        /// <summary>
        /// Same as BuildRequest, except the request also names the remote device instance to read
        /// from.
        /// </summary>
        private RestReadRemotePropertyMultipleRequest BuildRemoteRequest(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            RestReadRemotePropertyMultipleRequest request = new RestReadRemotePropertyMultipleRequest();
            request.DeviceInstance = deviceInstance;
            request.PropertyReferencesXml = GetPropertyReferencesXml(properties);

            if (NetworkTimeOut > 0)
            {
                request.TimeOut = NetworkTimeOut;
            }

            return request;
        }

        private Dictionary<ObjectPropertyReference, object> ReadRemotePropertiesUsingMultipleRead(int deviceInstance, IEnumerable<ObjectPropertyReference> properties)
        {
            RestReadRemotePropertyMultipleRequest request = BuildRemoteRequest(deviceInstance, properties);
            IRestResponse response = ((INetworkObject)Device).GetService<IRestCommunicationService>().SendRequest(request);

            return DecodeResponse(response);
        }

        /// <summary>
        /// All entries target one object on the remote device, so the result is keyed by property
        /// identifier alone.
        /// </summary>
        public Dictionary<PropertyIdentifier, object> ReadRemoteObjectProperties(int deviceInstance, ObjectIdentifier bacnetObjectIdentifier, params PropertyIdentifier[] properties)
        {
            List<ObjectPropertyReference> requestList = new List<ObjectPropertyReference>();

            foreach (PropertyIdentifier propertyIdentifier in properties)
            {
                requestList.Add(new ObjectPropertyReference(bacnetObjectIdentifier, propertyIdentifier));
            }

            Dictionary<ObjectPropertyReference, object> microDictionaryResult = ReadRemoteProperties(deviceInstance, requestList);
            Dictionary<PropertyIdentifier, object> result = new Dictionary<PropertyIdentifier, object>();

            foreach (KeyValuePair<ObjectPropertyReference, object> keyValuePair in microDictionaryResult)
            {
                // The array index is not part of this key. If two entries share a property
                // identifier, Add throws.
                result.Add(keyValuePair.Key.PropertyIdentifier, keyValuePair.Value);
            }

            return result;
        }
    }
}
