/*
 * Writes many BACnet properties in one REST request. Each tuple carries a property reference, a
 * priority and a value. BuildRequest turns the tuples into an XML list whose elements hold the
 * value as base64 ASN.1 text. WriteProperties sends that list through the device's communication
 * service and discards the returned response.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Rest.Enumerations;
using Braretix.Network.Data.Rest.Requests;
using Braretix.Network.Data.Bacnet.Asn;
using System.Text;

namespace Braretix.Network.Data.Rest.Services
{
    public class RestWritePropertyHelper
    {
        public IDevice Device
        {
            get { return m_Device; }
        }
        private IDevice m_Device;

        public int NetworkTimeOut
        {
            get { return m_NetworkTimeOut; }
            set { m_NetworkTimeOut = value; }
        }
        /// <summary>
        /// Defaults to 0, which BuildRequest treats as "leave the request's own TimeOut as it is".
        /// </summary>
        private int m_NetworkTimeOut;

        public RestWritePropertyHelper(IDevice device)
        {
            m_Device = device;
        }

        /// <summary>
        /// In each tuple, Item1 is the reference, Item2 is the priority (-1 for none) and Item3 is
        /// the value to encode.
        /// </summary>
        public void WriteProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var request = BuildRequest(properties);
            var service = Device.GetService<IRestCommunicationService>();

            service.SendRequest(request);
        }

        private RestWritePropertyMultipleRequest BuildRequest(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
        {
            var stringBuilder = new StringBuilder();

            using (var writer = XmlWriter.Create(stringBuilder))
            {
                writer.WriteStartElement("PropertyReferences");
                writer.WriteAttributeString("encode", "asn");

                // The sequence is enumerated once, here, so each tuple becomes exactly one
                // PropertyReference element in input order.
                foreach (var property in properties)
                {
                    WriteReference(writer, property);
                }

                writer.WriteEndElement();
            }

            RestWritePropertyMultipleRequest request = new RestWritePropertyMultipleRequest();
            request.PropertyReferencesXml = stringBuilder.ToString();

            if(NetworkTimeOut > 0)
            {
                request.TimeOut = NetworkTimeOut;
            }

            return request;
        }

        private void WriteReference(XmlWriter writer, Tuple<ObjectPropertyReference, int, object> reference)
        {
            writer.WriteStartElement("PropertyReference");
            writer.WriteAttributeString("type", reference.Item1.ObjectIdentifier.ObjectType.ToString());
            writer.WriteAttributeString("instance", reference.Item1.ObjectIdentifier.InstanceId.ToString());
            writer.WriteAttributeString("property", reference.Item1.PropertyIdentifier.ToString());

            if (reference.Item1.PropertyArrayIndex != -1)
            {
                writer.WriteAttributeString("arrayIndex", reference.Item1.PropertyArrayIndex.ToString());
            }

            // A priority of -1 leaves the attribute out, in the same way a -1 array index is
            // handled.
            if(reference.Item2 != -1)
            {
                writer.WriteAttributeString("priority", reference.Item2.ToString());
            }

            // Written after all attributes, because XmlWriter accepts attributes only before
            // element content. The value's ASN.1 encoding becomes the element text.
            writer.WriteValue(Convert.ToBase64String(AsnEncoder.Encode(reference.Item3)));

            writer.WriteEndElement();
        }
    }
}
