/*
 * Maps a BACnet object identifier to and from two sibling elements, InstanceNumber then
 * ObjectType, with no wrapper element. ReadXml expects the reader on InstanceNumber, consumes both
 * elements in that fixed order and stops on the following node. WriteXml writes into whatever
 * element the caller has open.
 */
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Resource override data structure
    /// </summary>
    [DataContract(Name = "ObjectIdentifierReference", Namespace = "")]
    public class OverriddenObjectIdentifierReference : IXmlSerializable
    {
        /// <summary>
        /// Instance number of the BACnet object
        /// </summary>
        [DataMember(Name = "instanceNumber")]
        public int InstanceNumber { get; set; }

        /// <summary>
        /// Type of the BACnet object
        /// </summary>
        [DataMember(Name = "objectType")]
        public int ObjectType { get; set; }

        public virtual XmlSchema GetSchema()
        {
            return null;
        }

        public virtual void ReadXml(XmlReader reader)
        {
            // The element name must match with an empty namespace, and the content must be an
            // integer; otherwise XmlException is thrown.
            InstanceNumber = reader.ReadElementContentAsInt("InstanceNumber", String.Empty);
            ObjectType = reader.ReadElementContentAsInt("ObjectType", String.Empty);
        }

        /// <summary>
        /// No start element is written here, so the caller must already have its container element
        /// open.
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            writer.WriteElementString("InstanceNumber", InstanceNumber.ToString());
            writer.WriteElementString("ObjectType", ObjectType.ToString());
        }
    }
}
