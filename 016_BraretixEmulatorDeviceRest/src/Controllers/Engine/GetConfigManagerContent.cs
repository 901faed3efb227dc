using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Get config manager content.
    /// </summary>
    [XmlRoot("ConfigManager")]
    public class GetConfigManagerContent : IXmlSerializable
    {
        /// <summary>
        /// Gets or sets the is busy flag.
        /// </summary>
        /// <value>
        /// The is busy.
        /// </value>
        public bool IsBusy { get; set; }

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
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            // bool.ToString gives "True" or "False" with a capital letter, not the lowercase
            // xsd:boolean form.
            writer.WriteElementString("Busy", IsBusy.ToString());
        }
    }
}
