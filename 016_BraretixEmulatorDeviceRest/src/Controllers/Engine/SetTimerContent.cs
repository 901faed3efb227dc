using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Defines the Timer element.
    /// </summary>
    [XmlRoot("Timer")]
    public class SetTimerContent : IXmlSerializable
    {
        /// <summary>
        /// The Value of the Timer property.
        /// </summary>
        /// <remarks>
        /// The timer value applied to the specified Timer element.
        /// </remarks>
        public int Value { get; set; }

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
            // The Timer start tag is consumed first, so the reader sits on the Value child. A
            // missing or non-integer Value throws.
            reader.ReadStartElement("Timer");

            Value = reader.ReadElementContentAsInt("Value", String.Empty);
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            // Only the inner Value element is written. The Timer root comes from the XmlRoot
            // attribute when the type is serialized.
            writer.WriteElementString("Value", Value.ToString());
        }
    }
}
