/*
 * Extends the property value DTO with a command priority that travels as an XML attribute and in
 * the tuple handed on for writing. Priority defaults to -1 and stays -1 when the priority
 * attribute is absent or empty. Reading takes the priority before the base parse, and writing
 * emits it before the base attributes.
 */
using Braretix.Network.Data.Bacnet;
using System;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
    /// <summary>
    /// Object reference property value and priority array index.
    /// </summary>
    public class ObjectPropertyPriorityValueDTO : ObjectPropertyValueDTO
    {

        #region Properties
        // Priority array index for command prioritization.
        [DataMember(Name = "priority")]
        public int Priority
        { get; set; }
        #endregion

        #region Constructors
        public ObjectPropertyPriorityValueDTO()
            : this(null, -1)
        { }

        public ObjectPropertyPriorityValueDTO(string value)
        : this(value, -1)
        { }

        public ObjectPropertyPriorityValueDTO(string value, int priority)
        : base(value)
        {
            Priority = priority;
        }
        #endregion

        #region Xml serialization implementation
        public Tuple<ObjectPropertyReference, int, byte[]> ToTuple()
        {
            // Value is read as Base64 text; a null Value gives null bytes, and malformed Base64
            // throws FormatException.
            return Tuple.Create(ToObjectPropertyReference(), Priority, Value == null ? null : Convert.FromBase64String(Value));
        }

        /// <summary>
        /// Parse the input XML
        /// </summary>
        /// <param name="reader"></param>
        public override void ReadXml(XmlReader reader)
        {
            // Read priority
            if (!string.IsNullOrEmpty(reader.GetAttribute(GetPropertyDataMemberName("Priority"))))
            {
                // Non-numeric attribute text throws FormatException here, before the base parse
                // runs.
                Priority = Int32.Parse(reader.GetAttribute(GetPropertyDataMemberName("Priority")));
            }

            // The priority is taken first, while the reader is still on this element's start node.
            base.ReadXml(reader);
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        protected override void OnWritePropertyReferenceXml(XmlWriter writer)
        {
            // Write priority
            writer.WriteAttributeString(GetPropertyDataMemberName("Priority"), Priority.ToString());

            // XmlWriter accepts attributes only before element content, so the priority must be
            // written before the base writes anything else.
            base.OnWritePropertyReferenceXml(writer);
        }
        #endregion
    }
}
