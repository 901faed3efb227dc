using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Braretix.Network.Data.Bacnet;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
	/// <summary>
	/// Holds an object property reference
	/// </summary>
	[DataContract(Name = "PropertyReference", Namespace = "")]
	public class ObjectPropertyReferenceDTO : IXmlSerializable
	{
		/// <summary>
		/// Gets or sets the object type
		/// </summary>
		[DataMember(Name = "type")]
		public string ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the object instance
		/// </summary>
		[DataMember(Name = "instance")]
		public int ObjectInstance { get; set; }

	
		/// <summary>
		/// Gets or sets the PropertyIdentifier
		/// </summary>
		[DataMember(Name = "property")]
		public string PropertyIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the property index
		/// </summary>
		[DataMember(Name = "arrayindex")]
		public int? ArrayIndex { get; set; }


		/// <summary>
		/// Cast an object reference property dto to an <see cref="ObjectPropertyReference"/>
		/// </summary>
		/// <returns>a structure representing a bacnet object property reference</returns>
		public ObjectPropertyReference ToObjectPropertyReference()
		{
			// Case-insensitive parsing; an unknown name throws, and the controller answers that
			// with a 500.
			ObjectType ots;
			if (!Enum.TryParse(ObjectType, true, out ots))
				throw new ArgumentException();

			PropertyIdentifier pis;
			if (!Enum.TryParse(PropertyIdentifier, true, out pis))
				throw new ArgumentException();

			return new ObjectPropertyReference
			{
				ObjectIdentifier = new ObjectIdentifier(ots, ObjectInstance),
				PropertyIdentifier = pis,
				PropertyArrayIndex = ArrayIndex.GetValueOrDefault(-1)
			};
		}

		#region IXmlSerializable implementation
		/// <summary>
		/// Returns the xml schema
		/// </summary>
		/// <returns></returns>
		public virtual XmlSchema GetSchema()
		{
			// Returning null follows the IXmlSerializable convention for types that need no
			// schema.
			return null;
		}

		/// <summary>
		/// Reads the document
		/// </summary>
		/// <param name="reader"></param>
		public virtual void ReadXml(XmlReader reader)
		{
			// read properties
			ObjectType = reader.GetAttribute(GetPropertyDataMemberName(nameof(ObjectType)));
			// Attribute names come from the DataMember names, so XML and JSON use the same keys,
			// such as "instance". A missing or non-numeric instance makes int.Parse throw.
			ObjectInstance = int.Parse(reader.GetAttribute(GetPropertyDataMemberName(nameof(ObjectInstance))));
			PropertyIdentifier =
				reader.GetAttribute(GetPropertyDataMemberName(nameof(PropertyIdentifier)));

			// A missing or empty arrayindex leaves ArrayIndex null, which later becomes -1.
			if (!string.IsNullOrEmpty(reader.GetAttribute(GetPropertyDataMemberName(nameof(ArrayIndex)))))
				ArrayIndex = int.Parse(reader.GetAttribute(GetPropertyDataMemberName(nameof(ArrayIndex))));
		}

		/// <summary>
		/// Writes the ObjectPropertyReference
		/// </summary>
		/// <param name="writer">The xml writer</param>
		public virtual void WriteXml(XmlWriter writer)
		{
			// write attrs
			writer.WriteStartElement("PropertyReference");
			// A null ObjectType or PropertyIdentifier is written as an empty attribute.
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ObjectType))
				, ObjectType);
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ObjectInstance))
				, ObjectInstance.ToString());
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(PropertyIdentifier))
				, PropertyIdentifier);
			// A null index writes no attribute, so a round trip keeps it null.
			if (ArrayIndex != null)
				writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ArrayIndex))
					, ArrayIndex.ToString());
			// Subclasses add their attributes or text here, before the element is closed.
			OnWritePropertyReferenceXml(writer);
			writer.WriteEndElement();
		}

		/// <summary>
		/// Writes the content of the PropertyReference element
		/// </summary>
		/// <param name="writer">The xml writer</param>
		protected virtual void OnWritePropertyReferenceXml(XmlWriter writer)
		{
		}

		/// <summary>
		/// Return the data member name for the given class property
		/// </summary>
		/// <param name="propertyName">The property name</param>
		/// <returns>throw if not found</returns>
		protected string GetPropertyDataMemberName(string propertyName)
		{
			// GetType makes subclasses find their own members as well. First throws on an unknown
			// name, and a property without DataMember makes the .Name access throw.
			var property = GetType().GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance)
				.First(p => p.Name == propertyName)
				.GetCustomAttribute<DataMemberAttribute>().Name;
			return property;
		}
		#endregion
	}
}
