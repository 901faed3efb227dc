using System;
using System.Xml;
using System.Xml.Serialization;
using Braretix.Network.Data.Bacnet;
using System.Runtime.Serialization;
using Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus;
using Newtonsoft.Json;

namespace Braretix.Emulator.Device.Rest.Controllers.Bacnet
{
	/// <summary>
	/// Holds an object reference property with its values
	/// <remarks>Created to help with serialization/deserialization of read property multiple requests</remarks>
	/// </summary>
	public class ObjectPropertyValueDTO : ObjectPropertyReferenceDTO
	{
		/// <summary>
		/// Gets or sets the value
		/// </summary>
		[DataMember(Name = "message")]
		public string Value { get; set; }

		/// <summary>
		/// Initialize a new instance with the base64 encoded value
		/// </summary>
		/// <param name="value">the raw value</param>
		public ObjectPropertyValueDTO(byte[] value)
			: this(Convert.ToBase64String(value))
		{
		}

		/// <summary>
		/// Initialize a new instance with the given value
		/// </summary>
		/// <param name="value">the value</param>
		public ObjectPropertyValueDTO(string value)
		{
			Value = value;
		}

		/// <summary>
		/// Creates an object property value dto
		/// </summary>
		/// <param name="opr">the object property reference</param>
		/// <param name="value">the read value</param>
		/// <remarks>
		/// <para>the given value could be an indicator of an error when communicating with a bacnet device when emulating a router</para>
		/// <para>In that case, value will be a bacnet field bus exception (be careful this is not an exception)</para>
		/// <para>if not, then a byte[] encoded ASN is expected</para>
		/// </remarks>
		/// <returns>the object property value DTO</returns>
		public static ObjectPropertyValueDTO CreateObjectPropertyValueDTO(ObjectPropertyReference opr, object value)
		{
			ObjectPropertyValueDTO result;
			// Error results are checked first, so they become the error DTO instead of a plain
			// value.
			if (value is FieldBusTransactionException)
			{
				result = new ObjectPropertyValueErrorDTO(value as FieldBusTransactionException);
			}
			else if (value is byte[])
			{
				result = new ObjectPropertyValueDTO(value as byte[]);
			}
			else
			{
				// Any other result type stops the whole read-multiple reply.
				throw new ArgumentException();
			}

			result.ObjectType = opr.ObjectIdentifier.ObjectType.ToString();
			result.ObjectInstance = opr.ObjectIdentifier.InstanceId;
			result.PropertyIdentifier = opr.PropertyIdentifier.ToString();
			// The index is always set, so results carry -1 where the request had none.
			result.ArrayIndex = opr.PropertyArrayIndex;
			
			return result;
		}
		#region XmlSerializable implementation

		/// <summary>
		/// Reads the default content of the property value element
		/// </summary>
		/// <param name="reader"></param>
		public override void ReadXml(XmlReader reader)
		{
			// read base content
			base.ReadXml(reader);
			// read value
			Value = string.Empty;
			// Moves from the element to its content; a text node is taken as the base64 value, and
			// an empty element gives an empty string.
			reader.Read();
			if (reader.NodeType == XmlNodeType.Text && reader.HasValue)
				Value = reader.Value;
		}

		/// <summary>
		/// Writes the Value element
		/// </summary>
		/// <param name="writer">The xml writer</param>
		protected override void OnWritePropertyReferenceXml(XmlWriter writer)
		{
			// The value is written as element text, after the subclass attributes.
			writer.WriteString(Value);
		}

		#endregion

	}

	/// <summary>
	/// The DTO for property value errors
	/// </summary>
	public class ObjectPropertyValueErrorDTO : ObjectPropertyValueDTO
	{
		/// <summary>
		/// Gets or sets the error number
		/// </summary>
		[DataMember(Name = "error")]
		public int ErrorNumber { get; set; }


		/// <summary>
		/// Gets or sets the error class
		/// </summary>
		[DataMember(Name = "errorClass")]
		public int ErrorClass { get; set; }


		/// <summary>
		/// Gets or sets the error code
		/// </summary>
		[DataMember(Name = "errorCode")]
		public int ErrorCode { get; set; }

		/// <summary>
		/// Initialize a new instance of the <see cref="ObjectPropertyValueErrorDTO"/>
		/// </summary>
		/// <param name="exception">the field bus exception sent by the child device</param>
		public ObjectPropertyValueErrorDTO(FieldBusTransactionException exception)
			: base("errorClass=" + exception.ErrorClass + ", errorCode=" + exception.ErrorCode)
		{
			// Every field bus error is reported with number 500.
			ErrorNumber = 500;
			ErrorCode = (int)exception.ErrorCode;
			ErrorClass = (int)exception.ErrorClass;
		}

		/// <summary>
		/// Writes the content of the PropertyReference element
		/// </summary>
		/// <param name="writer">The xml writer</param>
		protected override void OnWritePropertyReferenceXml(XmlWriter writer)
		{
			// The attributes must be written before the base writes text, because XML attributes
			// cannot follow content.
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ErrorNumber)), ErrorNumber.ToString());
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ErrorClass)), ErrorClass.ToString());
			writer.WriteAttributeString(GetPropertyDataMemberName(nameof(ErrorCode)), ErrorCode.ToString());
			base.OnWritePropertyReferenceXml(writer);
		}
	}
}
