using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
	/// <summary>
	/// Defines the bacnet read property multiple content when sent and response by the emulator
	/// </summary>
	[XmlRoot("PropertyReferences")]
	public class ReadPropertyMultipleContent : PropertyMultipleContent
	{
		/// <summary>
		/// Gets or sets the object properties collection
		/// </summary>
		public List<ObjectPropertyReferenceDTO> PropertyReferences { get; set; }

		#region XmlSerializable implementation
		/// <summary>
		/// Reads the document
		/// </summary>
		/// <param name="reader"></param>
		public override void ReadXml(XmlReader reader)
		{
			// Runs the base reader first, then reads each later element as one property reference
			// until the input ends.
			base.ReadXml(reader);

			// read property references
			PropertyReferences = new List<ObjectPropertyReferenceDTO>();
			while (reader.Read())
			{
				// Text, whitespace and end tags are skipped; only elements start a reference.
				if (reader.NodeType != XmlNodeType.Element)
					continue;

				var prop = new ObjectPropertyReferenceDTO();
				prop.ReadXml(reader);
				PropertyReferences.Add(prop);
			}
		}

		/// <summary>
		/// Writes the ReadPropertyMultipleRequest
		/// </summary>
		/// <param name="writer">The xml writer</param>
		public override void WriteXml(XmlWriter writer)
		{
			// Only the child elements are written; the outer element is left to the serializer.
			foreach (var objPropRef in PropertyReferences)
				objPropRef.WriteXml(writer);
		}
		#endregion
	}
}
