using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// Represents a node of the tree file structure.
    /// Implements <see cref="IXmlSerializable"/> to allow simplified serialization in xml
    /// </summary>
    [DataContract(Namespace = "", IsReference = true)]
    public abstract class Node : IXmlSerializable
    {
        /// <summary>
        /// Name of the root element in the XML schema.
        /// </summary>
        public abstract string XmlRootName { get; }

        /// <summary>
        /// Name of this object, either folder or file name
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// The href to use to get information about this object
        /// </summary>
        [DataMember]
        public virtual string Href { get; protected set; }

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
        public virtual void WriteXml(XmlWriter writer)
        {
            // Writes only the inner elements. The surrounding element named by XmlRootName is
            // written by the caller.
            writer.WriteElementString("Name", Name);
            writer.WriteElementString("Href", Href);
        }
    }
}
