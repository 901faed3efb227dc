/*
 * Base class for records that the persistency service stores. WriteXml emits a Record element
 * holding the Type (the full type name, which the loader gives to Type.GetType to rebuild the
 * record) and the OwnerId, then any subclass properties. ReadFromXmlNode sets OwnerId and lets the
 * subclass accept the node or reject it.
 */
using System;
using System.Xml;

namespace Braretix.Emulator.Device.Configuration.Persistency
{
    public abstract class PersistencyRecord
    {
        public String OwnerId { get; protected set; }

        public Boolean ReadFromXmlNode(PersistencyManagementService service, XmlNode node)
        {
            OwnerId = node.SelectSingleNode("OwnerId").InnerText;

            return ReadPropertiesFromXml(service, node);
        }

        protected virtual Boolean ReadPropertiesFromXml(PersistencyManagementService service, XmlNode node)
        {
            return true;
        }

        public void WriteXml(System.Xml.XmlWriter writer)
        {
            writer.WriteStartElement("Record");

            // Record persistency type
            writer.WriteElementString("Type", this.GetType().FullName);

            // Record owner Id
            writer.WriteElementString("OwnerId", OwnerId);

            // Write any type-specific properties of the record
            WritePropertiesToXml(writer);

            writer.WriteEndElement();
        }

        protected virtual void WritePropertiesToXml(System.Xml.XmlWriter writer)
        {
        }
    }
}
