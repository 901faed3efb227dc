/*
 * Reads many BACnet properties in one REST request. BuildRequest writes an XML list of property
 * references that asks for ASN encoding, the device's communication service sends it, and
 * DecodeResponse turns each returned reference into a dictionary entry. An entry holds either a
 * value decoded from base64 ASN.1 text or an Error when the reply gives the reference a positive
 * error attribute. Reply entries whose type, instance, property, index or error attribute cannot
 * be parsed are dropped, so the result may hold fewer entries than were requested.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Xml.Linq;

using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Rest.Enumerations;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Bacnet.Asn;
using RestSharp;

namespace Braretix.Network.Data.Rest.Services
{
    public class RestReadPropertyHelper : ReadPropertyHelper
    {
        public RestReadPropertyHelper(IDevice device)
        : base(device)
        { /* NOP */ }

        /// <summary>
        /// The keys of the returned dictionary are rebuilt from the reply, not taken from the list
        /// passed in.
        /// </summary>
        protected override Dictionary<ObjectPropertyReference, object> ReadPropertiesUsingMultipleRead(List<ObjectPropertyReference> properties)
        {
            var request = BuildRequest(properties);
            var service = Device.GetService<IRestCommunicationService>();

            var restResult = service.SendRequest(request);

            return DecodeResponse(restResult);
        }

        private RestReadPropertyMultipleRequest BuildRequest(List<ObjectPropertyReference> properties)
        {
            var stringBuilder = new StringBuilder();

            using (var writer = XmlWriter.Create(stringBuilder))
            {
                writer.WriteStartElement("PropertyReferences");
                // The encode="asn" attribute matches the base64 ASN.1 decoding done in
                // DecodeReferenceFromXml.
                writer.WriteAttributeString("encode", "asn");

                foreach (var property in properties)
                {
                    WriteReference(writer, property);
                }

                writer.WriteEndElement();
            }

            RestReadPropertyMultipleRequest request = new RestReadPropertyMultipleRequest();
            request.PropertyReferencesXml = stringBuilder.ToString();

            // A zero or negative NetworkTimeOut leaves the request's own TimeOut value in place.
            if(NetworkTimeOut > 0)
            {
                request.TimeOut = NetworkTimeOut;
            }

            return request;
        }

        private void WriteReference(XmlWriter writer, ObjectPropertyReference reference)
        {
            writer.WriteStartElement("PropertyReference");
            writer.WriteAttributeString("type", reference.ObjectIdentifier.ObjectType.ToString());
            writer.WriteAttributeString("instance", reference.ObjectIdentifier.InstanceId.ToString());
            writer.WriteAttributeString("property", reference.PropertyIdentifier.ToString());

            // An index of -1 means the whole property, so the attribute is left out. The decoder
            // turns a missing attribute back into -1.
            if (reference.PropertyArrayIndex != -1)
            {
                writer.WriteAttributeString("arrayIndex", reference.PropertyArrayIndex.ToString());
            }

            writer.WriteEndElement();
        }

        private Dictionary<ObjectPropertyReference, object> DecodeResponse(IRestResponse response)
        {
            var retVal = new Dictionary<ObjectPropertyReference, object>();

            // The reply status is not checked; XDocument.Parse throws if the content is not XML.
            var doc = XDocument.Parse(response.Content);

            // The root must be named PropertyReferences; any other root yields an empty result
            // without error.
            foreach (var node in doc.Elements("PropertyReferences").Elements("PropertyReference"))
            {
                DecodeReferenceFromXml(node, retVal);
            }

            return retVal;
        }

        private void DecodeReferenceFromXml(XElement node, Dictionary<ObjectPropertyReference, object> result)
        {
            var objectType = (string)node.Attribute("type");
            var objectInstance = (string)node.Attribute("instance");
            var property = (string)node.Attribute("property");
            // Defaults mirror the request side: no arrayIndex means -1, and no error attribute
            // means "0", which counts as success.
            var arrayIndex = (string)node.Attribute("arrayIndex") ?? "-1";
            var encodedValue = (string)node.Attribute("error") ?? "0";
            var value = node.Value;

            ObjectType type;
            // ignoreCase is true here. Enum.TryParse also accepts numeric strings, so "2" is read
            // as the member whose value is 2.
            if (!Enum.TryParse(objectType, true, out type))
            {
                return;
            }

            int instance;
            if (!int.TryParse(objectInstance, out instance))
            {
                return;
            }

            PropertyIdentifier prop;
            if (!PropertyIdentifier.TryParse(property, true, out prop))
            {
                return;
            }

            int idx;
            if (!int.TryParse(arrayIndex, out idx))
            {
                return;
            }

            int encoded;
            if(!int.TryParse(encodedValue, out encoded))
            {
                return;
            }

            var obj = new ObjectIdentifier(type, instance);
            var propertyRef = new ObjectPropertyReference(obj, prop, idx);

            // Only a positive error value produces an Error entry; 0 or a negative value goes on
            // to decode the value.
            if (encoded > 0)
            {
                var error = new Error();
                
                ErrorClass errClass;
                ErrorCode errCode;
                // These parses are case-sensitive. If either fails, the Error is still added with
                // its default class and code.
                if (Enum.TryParse((string)node.Attribute("errorClass"), out errClass) && Enum.TryParse((string)node.Attribute("errorCode"), out errCode))
                {
                    error.ErrorClass.Value = errClass;
                    error.ErrorCode.Value = errCode;
                }

                // Dictionary.Add throws when the reply repeats a reference that compares equal,
                // which ends the whole read.
                result.Add(propertyRef, error);
                return;
            }

            // Bad base64 throws FormatException rather than being skipped like the attribute parse
            // failures above.
            byte[] encodedObject = Convert.FromBase64String(value);
            var anyValue = (AnyValue)AsnDecoder.Decode(typeof(AnyValue), encodedObject);

            var decodedValue = AsnUtils.DecodeAnyValue(propertyRef, anyValue);
            result.Add(propertyRef, decodedValue);
        }
    }
}
