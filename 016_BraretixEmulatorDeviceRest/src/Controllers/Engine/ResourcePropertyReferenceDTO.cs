using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Braretix.Emulator.Device.Model.Services.Engine;

namespace Braretix.Emulator.Device.Rest.Controllers.Engine
{
    /// <summary>
    /// Identifies a resource and a property of this resource.
    /// </summary>
    [DataContract(Name = "PropertyReference", Namespace = "")]
    public class ResourcePropertyReferenceDTO
        : IXmlSerializable
    {
        /// <summary>
        /// The property to access (readable or writeable).
        /// </summary>
        [DataMember(Name = "property")]
        public int Property { get; set; }

        /// <summary>
        /// The module index.
        /// </summary>
        [DataMember(Name = "moduleIndex")]
        public int ModuleIndex { get; set; }

        /// <summary>
        /// The resource identifier.
        /// </summary>
        [DataMember(Name = "resourceIndex")]
        public int ResourceIndex { get; set; }

        /// <summary>
        /// The requested property value.
        /// </summary>
        public float Value { get; set; }

        /// <summary>
        /// Schema
        /// </summary>
        /// <returns></returns>
        public virtual XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Parse the input XML
        /// </summary>
        /// <param name="reader"></param>
        public virtual void ReadXml(XmlReader reader)
        {
            // The attribute names come from the DataMember names, for example "property",
            // "moduleIndex" and "resourceIndex". A missing attribute makes int.Parse throw. Value
            // is not read from the request.
            Property = int.Parse(reader.GetAttribute(GetPropertyDataMemberName("Property")));
            ModuleIndex = int.Parse(reader.GetAttribute(GetPropertyDataMemberName("ModuleIndex")));
            ResourceIndex = int.Parse(reader.GetAttribute(GetPropertyDataMemberName("ResourceIndex")));
        }

        /// <summary>
        /// Write XML output
        /// </summary>
        public virtual void WriteXml(XmlWriter writer)
        {
            writer.WriteStartElement("ResourceReference");

            writer.WriteAttributeString(GetPropertyDataMemberName("Property"), Property.ToString());
            writer.WriteAttributeString(GetPropertyDataMemberName("ModuleIndex"), ModuleIndex.ToString());
            writer.WriteAttributeString(GetPropertyDataMemberName("ResourceIndex"), ResourceIndex.ToString());
            // The value is written with the invariant culture so the decimal point is always '.',
            // for example 1.5 rather than 1,5.
            writer.WriteString(Value.ToString(CultureInfo.InvariantCulture));

            writer.WriteEndElement();
        }

        /// <summary>
        /// Gets the name of the property data member.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns></returns>
        protected string GetPropertyDataMemberName(string propertyName)
        {
            // The property is looked up by reflection on the runtime type. The name must be a
            // public instance property carrying DataMember, otherwise First or the Name access
            // throws.
            return GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public).First(p => p.Name == propertyName).GetCustomAttribute<DataMemberAttribute>().Name;
        }

        /// <summary>
        /// Converts the DTO to its core object.
        /// </summary>
        /// <returns></returns>
        public ResourcePropertyReference ToResourcePropertyReference()
        {
            // Value is left out because this reference only addresses what to read.
            return new ResourcePropertyReference { Property = Property, ModuleIndex = ModuleIndex, ResourceIndex = ResourceIndex };
        }
    }
}
