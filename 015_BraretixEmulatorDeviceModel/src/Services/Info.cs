using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.Services
{
    /// <summary>
    /// Information about the device, with all its supported services
    /// </summary>
    [DataContract(Namespace = "")]
    public class Info : IXmlSerializable
    {
        /// <summary>
        /// List of supported services
        /// </summary>
        [DataMember]
        public virtual List<SupportedService> SupportedServices { get; set; }

        /// <summary>
        /// Name of the Device
        /// </summary>
        public string ControllerName { get; set; }

        /// <summary>
        /// Device model type
        /// </summary>
        public string ModelType { get; set; }

        /// <summary>
        /// Firmware Version
        /// </summary>
        public string DeviceVersion { get; set; }

        /// <summary>
        /// Device model name
        /// </summary>
        public string ModelName { get; set; }

        /// <inheritdoc />
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <inheritdoc />
        public void ReadXml(XmlReader reader)
        {
        }

        /// <inheritdoc />
        public void WriteXml(XmlWriter writer)
        {
            // The supported services are written before the Device element. SupportedServices must
            // not be null, or the foreach throws.
            writer.WriteStartElement(Helper.DeviceSupportedServiceListName);
            foreach (var service in SupportedServices)
            {
                service.WriteXml(writer);
            }
            writer.WriteEndElement();

            // Device information
            writer.WriteStartElement("Device");
            // DeviceVersion is written under the element name SoftwareVersion, not under the
            // property name.
            writer.WriteElementString("ControllerName", ControllerName);
            writer.WriteElementString("ModelName", ModelName);
            writer.WriteElementString("ModelType", ModelType);
            writer.WriteElementString("SoftwareVersion", DeviceVersion);
            writer.WriteEndElement();
        }
    }
}
