using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.Services
{
    /// <summary>
    /// Service (supporting a set of methods and data objects) supported by the device
    /// </summary>
    [DataContract(Namespace = "")]
    public class SupportedService
    {
        /// <summary>
        /// The service type (common name i.e., BACnet)
        /// </summary>
        [DataMember]
        public string ServiceType { get; set; }

        /// <summary>
        /// The name of the service or interface (REST i.e.)
        /// </summary>
        [DataMember(Name = "Name")]
        public string ServiceName { get; set; }

        internal virtual void WriteXml(XmlWriter writer)
        {
            // The service type itself becomes the element name, so it must be a valid XML name. A
            // null or empty value makes the writer throw.
            writer.WriteStartElement(ServiceType);
            writer.WriteElementString("Name", ServiceName);
            writer.WriteEndElement();
        }
    }
}
