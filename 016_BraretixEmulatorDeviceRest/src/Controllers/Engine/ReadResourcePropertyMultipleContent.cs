using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Request parameters to read resource multiple.
    /// </summary>
    [XmlRoot("ResourceReferences")]
    public class ReadResourcePropertyMultipleContent
        : IXmlSerializable
    {
        /// <summary>
        /// Gets or sets the resource references.
        /// </summary>
        /// <value>
        /// The resource references.
        /// </value>
        public List<ResourcePropertyReferenceDTO> ResourceReferences { get; set; }

        /// <summary>
        /// Schema
        /// </summary>
        /// <returns></returns>
        public virtual XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Reads from XML.
        /// </summary>
        /// <param name="reader">The reader.</param>
        public void ReadXml(XmlReader reader)
        {
            // There is no check on the root name. Every element the reader reaches, including the
            // root itself, is parsed as a reference, so the root must also carry the three
            // attributes or parsing throws.
            ResourceReferences = new List<ResourcePropertyReferenceDTO>();
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    ResourcePropertyReferenceDTO propertyReference = new ResourcePropertyReferenceDTO();
                    propertyReference.ReadXml(reader);
                    ResourceReferences.Add(propertyReference);
                }
            }
        }

        /// <summary>
        /// Writes to XML.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void WriteXml(XmlWriter writer)
        {
            // This throws if ResourceReferences is null, for example on an instance whose ReadXml
            // was never run.
            foreach (ResourcePropertyReferenceDTO propertyReference in ResourceReferences)
            {
                propertyReference.WriteXml(writer);
            }
        }
    }
}
