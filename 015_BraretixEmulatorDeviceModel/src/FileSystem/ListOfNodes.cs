using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Model.FileSystem
{
    /// <summary>
    /// List of Nodes (either <see cref="FolderObject"/> or <see cref="FileObject"/>).
    /// It is an abstract class, that must be inherited to give the XML elements the correct tag name.
    /// Define a list of nodes in the tree structure and serialize in XML.
    /// </summary>
    [DataContract(Namespace = "")]
    public abstract class ListOfNodes<T> : IXmlSerializable where T : Node
    {
        /// <summary>
        /// List of <see cref="Node"/>
        /// </summary>
        [DataMember]
        public List<T> Items { get; set; }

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
            // A null list writes nothing, so the enclosing element stays empty.
            if (Items == null)
                return;

            foreach (var item in Items)
            {
                // Each item is wrapped in its own element, File or FileFolder, because
                // Node.WriteXml writes only the inner content.
                writer.WriteStartElement(item.XmlRootName);
                item.WriteXml(writer);
                writer.WriteEndElement();
            }
        }
    }
}
