/*
 * Turns a batch of property writes into one XML document and sends it through the device's
 * RestBacnetService as a single write-multiple request. The request goes either to the device
 * itself or, when a device instance is given, to a remote device. Each tuple holds the property
 * reference, the priority and the value. Both builders use WriteReference, so local and remote
 * batches are encoded the same way.
 */
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Network.Data.Rest.Requests.V1.Bacnet;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.Bacnet
{
   public class RestWritePropertyHelper
   {
      private IDevice m_Device;
      /// <summary>
      /// A value of zero or less leaves the request's own timeout unchanged; only a positive value
      /// is copied onto the request.
      /// </summary>
      private int m_NetworkTimeOut;

      /// <summary>
      /// Gets the device.
      /// </summary>
      public IDevice Device
      {
         get { return m_Device; }
      }

      public int NetworkTimeOut
      {
         get { return m_NetworkTimeOut; }
         set { m_NetworkTimeOut = value; }
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="RestWritePropertyHelper"/> class.
      /// </summary>
      /// <param name="device">The device.</param>
      public RestWritePropertyHelper(IDevice device)
      {
         this.m_Device = device;
      }

      /// <summary>
      /// Writes the properties.
      /// </summary>
      /// <param name="properties">The properties.</param>
      public void WriteProperties(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         RestWritePropertyMultipleRequest request = this.BuildRequest(properties);

         // Send the request.
         RestBacnetService backnetService = Device.GetService<RestBacnetService>();
         // The device must have a RestBacnetService registered, because the helper holds no
         // connection of its own.
         backnetService.SendRequest(request);
      }

      private RestWritePropertyMultipleRequest BuildRequest(IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         // Build the list of properties to write.
         StringBuilder builder = new StringBuilder();

         // The writer is disposed before builder.ToString is called, which flushes the buffered
         // XML into the builder; reading it inside the using block could give an incomplete
         // document.
         using (XmlWriter writer = XmlWriter.Create(builder))
         {
            writer.WriteStartElement("PropertyReferences");
            writer.WriteAttributeString("encode", "asn");

            foreach (Tuple<ObjectPropertyReference, int, object> reference in properties)
            {
               WriteReference(writer, reference);
            }

            writer.WriteEndElement();
         }

         RestWritePropertyMultipleRequest request = new RestWritePropertyMultipleRequest();
         request.PropertyReferencesXml = builder.ToString();

         if (this.NetworkTimeOut > 0)
         {
            request.TimeOut = this.NetworkTimeOut;
         }

         return request;
      }

      private RestWriteRemotePropertyMultipleRequest BuildRemoteRequest(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         // Build the list of properties to write.
         StringBuilder builder = new StringBuilder();

         using (XmlWriter writer = XmlWriter.Create(builder))
         {
            writer.WriteStartElement("PropertyReferences");
            writer.WriteAttributeString("encode", "asn");

            foreach (Tuple<ObjectPropertyReference, int, object> reference in properties)
            {
               WriteReference(writer, reference);
            }

            writer.WriteEndElement();
         }

         // Builds the same document as the local request, with the target device instance added.
         RestWriteRemotePropertyMultipleRequest request = new RestWriteRemotePropertyMultipleRequest();
         request.DeviceInstance = deviceInstance;
         request.PropertyReferencesXml = builder.ToString();
         if (this.NetworkTimeOut > 0)
         {
            request.TimeOut = this.NetworkTimeOut;
         }

         return request;
      }

      private void WriteReference(XmlWriter writer, Tuple<ObjectPropertyReference, int, object> reference)
      {
         writer.WriteStartElement("PropertyReference");
         writer.WriteAttributeString("type", reference.Item1.ObjectIdentifier.ObjectType.ToString());
         writer.WriteAttributeString("instance", reference.Item1.ObjectIdentifier.InstanceId.ToString());
         writer.WriteAttributeString("property", reference.Item1.PropertyIdentifier.ToString());
         // A value of -1 means no array index or no priority, so that attribute is left out
         // entirely.
         if (reference.Item1.PropertyArrayIndex != -1)
         {
            writer.WriteAttributeString("arrayIndex", reference.Item1.PropertyArrayIndex.ToString());
         }
         if (reference.Item2 != -1)
         {
            writer.WriteAttributeString("priority", reference.Item2.ToString());
         }
         // The value is ASN-encoded and stored as Base64 text, which matches the encode="asn"
         // attribute on the root; for example, the bytes 0x91 0x01 become "kQE=".
         writer.WriteValue(Convert.ToBase64String(AsnEncoder.Encode(reference.Item3)));
         writer.WriteEndElement();
      }

      /// <summary>
      /// Works like WriteProperties, but the batch targets the given remote device instance while
      /// still being sent through this device's RestBacnetService.
      /// </summary>
      public void WriteRemoteProperties(int deviceInstance, IEnumerable<Tuple<ObjectPropertyReference, int, object>> properties)
      {
         RestWriteRemotePropertyMultipleRequest request = this.BuildRemoteRequest(deviceInstance, properties);

         // Send the request.
         RestBacnetService backnetService = Device.GetService<RestBacnetService>();
         backnetService.SendRequest(request);
      }
   }
}
