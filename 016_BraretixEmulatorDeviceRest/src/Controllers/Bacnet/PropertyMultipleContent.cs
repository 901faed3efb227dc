using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
    /// <summary>
    /// Property multiple content.
    /// </summary>
    public class PropertyMultipleContent
       : IXmlSerializable
    {
        /// <summary>
        /// Gets or sets the encoding.
        /// </summary>
        /// <value>
        /// The encoding.
        /// </value>
        [DataMember(Name = "encode")]
        public string Encode { get; set; }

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
            // This reads the literal "encode" attribute, so it must stay in step with the
            // DataMember name used by WriteXml. A missing attribute leaves Encode null.
            Encode = reader.GetAttribute("encode");
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        /// <param name="writer"></param>
        public virtual void WriteXml(XmlWriter writer)
        {
            // When Encode is null, WriteAttributeString writes an empty attribute value.
            writer.WriteAttributeString(GetPropertyDataMemberName("Encode"), Encode);
        }

        /// <summary>
        /// Gets the name of the property data member.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns></returns>
        protected string GetPropertyDataMemberName(string propertyName)
        {
            // Reflection on the runtime type means subclasses resolve the same base member. A
            // property without DataMember makes this throw.
            return GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public).First(p => p.Name == propertyName).GetCustomAttribute<DataMemberAttribute>().Name;
        }
    }

    /// <summary>
    /// Write property multiple request content
    /// </summary>
    [XmlRoot("PropertyReferences")]
    public class WritePropertyMultipleContent : PropertyMultipleContent
    {

        /// <summary>
        /// Gets or sets the property references.
        /// </summary>
        /// <value>
        /// The property references.
        /// </value>
        public List<ObjectPropertyPriorityValueDTO> PropertyReferences { get; set; }

        /// <summary>
        /// Parse the input XML
        /// </summary>
        /// <param name="reader"></param>
        public override void ReadXml(XmlReader reader)
        {
            // The encode attribute is read while the reader still sits on the root element, before
            // Read() moves past it.
            base.ReadXml(reader);

            // Read objects
            PropertyReferences = new List<ObjectPropertyPriorityValueDTO>();
            // Each element after the root becomes one priority-value reference. Its child content
            // must be consumed by the DTO's ReadXml, otherwise inner elements are misread as
            // further references.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    ObjectPropertyPriorityValueDTO propertyReference = new ObjectPropertyPriorityValueDTO();
                    propertyReference.ReadXml(reader);
                    PropertyReferences.Add(propertyReference);
                }
            }
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        /// <param name="writer"></param>
        public override void WriteXml(XmlWriter writer)
        {
            // Write elements
            foreach (ObjectPropertyPriorityValueDTO propertyReference in PropertyReferences)
            {
                propertyReference.WriteXml(writer);
            }
        }
    }
}
