using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Request parameters to get overridden resources
    /// </summary>
    [XmlRoot("Override")]
    public class GetOverriddenResourcesContent : IXmlSerializable
    {
        /// <summary>
        /// Reference to the resources that will be returned to be overridden
        /// The returned resources can be object identifier of the BACnet resources
        /// </summary>
        public List<OverriddenObjectIdentifierReference> ResourceReferences { get; set; }

        /// <summary>
        /// Schema
        /// </summary>
        /// <returns></returns>
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Parse the input XML
        /// </summary>
        /// <param name="reader"></param>
        public virtual void ReadXml(XmlReader reader)
        {
            reader.MoveToContent();
            // This consumes the Override start tag. It throws if the root element has another
            // name.
            reader.ReadStartElement("Override");

            ResourceReferences = new List<OverriddenObjectIdentifierReference>();
            // Each reference starts at an InstanceNumber element. ReadXml consumes it and its
            // ObjectType element and stops on the node after them, so Read() moves on only past
            // a node that is not an element.
            while (!reader.EOF)
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    OverriddenObjectIdentifierReference overrideReference = new OverriddenObjectIdentifierReference();
                    overrideReference.ReadXml(reader);
                    ResourceReferences.Add(overrideReference);
                }
                else
                {
                    reader.Read();
                }
            }
        }


        /// <summary>
        /// Write XML output
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            // A null list writes no children rather than throwing. ReadXml always sets a list,
            // possibly empty.
            if (ResourceReferences != null)
            {
                foreach (OverriddenObjectIdentifierReference overrideReference in ResourceReferences)
                {
                    overrideReference.WriteXml(writer);
                }
            }
        }

        /// <summary>
        /// Creates the list of overridden resource from the input list of values
        /// The list of values is  either BACnetObjectIdentifier or DeviceObjectPropertyRef
        /// </summary>
        /// <param name="values"></param>
        public void CreateOverriddenResourceList(List<object> values)
        {

        }
    }
}
