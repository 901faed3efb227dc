/*
 * Exposes a configured resource as a BACnet object. The object name and identifier come from the
 * XML Configuration element, and the matching standard object is fetched lazily from the
 * emulator's BacnetDatabase on first use. Reads first consult ValuesFromResourceMapping, whose
 * delegates take the array index, and otherwise fall back to the standard object's properties.
 * Writes to PresentValue or PriorityArray take a priority path whose hooks are empty here and can
 * be overridden by derived types. UpdateConfiguration must have set the identifier before
 * ObjectType, ObjectInstanceId or StandardObject are read, because those throw until then.
 */
using System.Xml.Linq;
using System;
using System.Collections.Generic;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Network.Data.Bacnet.Asn;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Shared.Properties;

namespace Braretix.Emulator.Device.Configuration
{
	public abstract class BacnetObjectResource : Resource, IBacnetResource
	{
		/// <summary>
		/// Cached standard object. It is null until StandardObject is first read, and again after
		/// ResetStandardObject.
		/// </summary>
		private StandardBacnetObject m_StandardObject;
		/// <summary>
		/// Entries here win over the standard object's properties in ReadProperty. The constructor
		/// seeds ObjectName, and derived types can add more.
		/// </summary>
		protected Dictionary<PropertyIdentifier, Func<int, object>> ValuesFromResourceMapping { get; private set; }

		public StandardBacnetObject StandardObject
		{
			get
			{
				if (m_StandardObject == null)
				{
					// The cache is assigned before SetupBacnetProperties runs, so an override that
					// reads StandardObject gets this instance instead of triggering another fetch.
					m_StandardObject = Manager.Emulator.GetService<BacnetDatabase>().GetObject(BacnetObjectIdentifier, true);
					SetupBacnetProperties();
				}
				return m_StandardObject;
			}
		}

		#region Private members

		/// <summary>
		/// Both stay null until UpdateConfiguration finds a Configuration element. The getters
		/// below throw while they are null.
		/// </summary>
		private ObjectType? m_ObjectType;
		private int? m_ObjectInstanceId;

		#endregion

		#region Public properties

		public bool InService { get; protected set; } = true;
		public virtual ObjectType ObjectType
		{
			get
			{
				if (m_ObjectType == null)
				{
					throw new MemberAccessException(string.Format("Object identifier for this resource {0} has not been set yet!", Name));
				}

				return m_ObjectType.Value;
			}
		}

		public int ObjectInstanceId
		{
			get
			{
				if (m_ObjectInstanceId == null)
				{
					throw new MemberAccessException(string.Format("Object instance id for this resource {0} has not been set yet!", Name));
				}

				return m_ObjectInstanceId.Value;
			}
		}

		/// <summary>
		/// Built on every access, so it throws the same MemberAccessException as ObjectType or
		/// ObjectInstanceId while either is unset.
		/// </summary>
		public virtual ObjectIdentifier BacnetObjectIdentifier
		{
			get { return new ObjectIdentifier(ObjectType, ObjectInstanceId); }
		}

		public string ObjectName { get; private set; }
		public GenericProperty<String> Description { get; private set; }

		#endregion

		#region Ctor, Dtor

		public BacnetObjectResource(ResourceManager manager)
			: base(manager)
		{
			// Setup values
			ValuesFromResourceMapping = new Dictionary<PropertyIdentifier, Func<int, object>>
			{
				{ PropertyIdentifier.ObjectName, (arrayIndex) => ObjectName }
			};
		}

		#endregion  // Ctor, Dtor

		protected override void InitializeProperties()
		{
			base.InitializeProperties();

			AddProperty(Description = new GenericProperty<String>(this, "Description"));
		}

		/// <summary>
		/// If the Configuration element is absent, the name and identifier keep their earlier
		/// values. If it is present but has no identifier, the null-conditional reads reset both id
		/// fields to null.
		/// </summary>
		protected override void UpdateConfiguration(XDocument document)
		{
			base.UpdateConfiguration(document);

			XElement configurationElement = document.Root.Element("Configuration");

			if (configurationElement != null)
			{
				// A missing ObjectName element gives null, which ReadProperty then returns for
				// PropertyIdentifier.ObjectName.
				ObjectName = configurationElement.Element("ObjectName")?.Value;
				LoggingProvider.Default.Trace($"Resource {Name} has object name {ObjectName}");

				var bacnetObjectId = configurationElement.ExtractObjectIdentifier();
				m_ObjectType = bacnetObjectId?.ObjectType;
				m_ObjectInstanceId = bacnetObjectId?.InstanceId;
			}
		}

		protected virtual void SetupBacnetProperties()
		{
		}

		#region BACnet

		#region IBacnetObject Members

		public virtual object ReadProperty(PropertyIdentifier propertyId, int arrayIndex)
		{
			if (ValuesFromResourceMapping.ContainsKey(propertyId))
			{
				return ValuesFromResourceMapping[propertyId](arrayIndex);
			}

			BacnetProperty property = null;
			try
			{
				property = StandardObject.Properties.GetPropertyFromIdentifier(propertyId);
			}
			catch (Exception) { }

			if (property == null)
			{
				throw new FieldBusTransactionException($"Property '{propertyId}' was not found.", ErrorClass.Property, ErrorCode.UnknownProperty);
			}

			// Values are read back as the property's type (a REAL held as Double reads as Single).
			return property.Value is IConvertible && !property.ValueType.IsEnum ? Convert.ChangeType(property.Value, property.ValueType, System.Globalization.CultureInfo.InvariantCulture) : property.Value;
		}

		/// <summary>
		/// Decodes the ASN bytes using the target property's declared ValueType, then hands the
		/// result to the object overload. An unknown property is not turned into a
		/// FieldBusTransactionException here.
		/// </summary>
		public void WriteProperty(PropertyIdentifier propertyId, int arrayIndex, int priority, byte[] asnValue)
		{
			Type parsingType = StandardObject.Properties.GetPropertyFromIdentifier(propertyId).ValueType;

			object parsedValue = AsnDecoder.Decode(parsingType, asnValue);

			WriteProperty(propertyId, arrayIndex, priority, parsedValue);
		}

		public virtual void WriteProperty(PropertyIdentifier propertyId, int arrayIndex, int priority, object value)
		{
			var property = StandardObject.Properties.GetPropertyFromIdentifier(propertyId);

			if (propertyId == PropertyIdentifier.PresentValue || propertyId == PropertyIdentifier.PriorityArray)
			{
				// A priority of zero or less is replaced by the control engine's
				// DefaultPriorityArrayWriteIndex.
				if (priority <= 0)
				{
					priority = (Manager.Emulator.GetService<ControlEngine.ControlEngine>() as IBacnetControlEngine).DefaultPriorityArrayWriteIndex;
				}

				if (IsValueValidForWriting(priority, value))
				{
					// Without a PriorityArray, the value is stored directly on the property being
					// written. With one, null goes to SetNullOnPriority and any other value goes
					// to SetValueOnPriority.
					var priorityArrayProp = (PriorityArray)StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray)?.Value;

					if (priorityArrayProp == null)
					{
						property.Value = value;
					}
					else
					{
						if (value == null)
						{
							SetNullOnPriority(priorityArrayProp, priority);
						}
						else
						{
							SetValueOnPriority(priorityArrayProp, priority, value);
						}
					}

					// Runs after either branch, but only when IsValueValidForWriting accepted the
					// write.
					OnPriorityValueChanged(priority);
				}
			}
			else
			{
				property.Value = value;
			}
		}

		/// <summary>
		/// Returns true for every input unless overridden.
		/// </summary>
		public virtual bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority)
		{
			return true;
		}

		protected virtual bool IsValueValidForWriting(int priority, object value)
		{
			return true;
		}

		protected virtual void OnPriorityValueChanged(int priority)
		{
		}

		protected virtual void SetValueOnPriority(PriorityArray priorityArrayProp, int priority, object value)
		{
		}

		protected virtual void SetNullOnPriority(PriorityArray priorityArrayProp, int priority)
		{
		}

		/// <summary>
		/// The next StandardObject access fetches the object again and reruns
		/// SetupBacnetProperties.
		/// </summary>
		protected virtual void ResetStandardObject()
		{
			m_StandardObject = null;
		}

		public void ClearValuesAndOverrides()
		{
			var priorityArrayProp = (PriorityArray)StandardObject?.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PriorityArray)?.Value;

			if (priorityArrayProp != null)
			{
				// Priority slots are numbered 1 to 16, so the loop passes those values rather than
				// zero-based indexes.
				for (int i = 1; i <= 16; ++i)
				{
					SetNullOnPriority(priorityArrayProp, i);
				}
			}
			else
			{
                // no PriorityArray, but still a possible "fixed" value
                var presentValueProp = StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PresentValue);
				if (presentValueProp != null)
					presentValueProp.Value = null;
			}

            // If the object has an OutOfService property, it is set to false after the values are
            // cleared.
            var supportsOverride = StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.OutOfService);
            if (supportsOverride != null)
                supportsOverride.Value = false;
        }

		#endregion

		#endregion
	}
}
