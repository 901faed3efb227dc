/*
 * Saves and restores selected BACnet object state as XML persistency records. Each record is keyed
 * by an owner id of the form type/index, built from the object. On load, the owner id is split
 * back into its parts and the matching resource is fetched from the ResourceManager.
 * ReadBacnetObjectProperties then restores the saved values onto that resource. The base record
 * keeps OutOfService, and the three commandable subclasses add priority slots 1, 8 and optionally
 * 16; the binary one can also keep its change-of-state count and elapsed active time. Each
 * subclass reads the same element names its writer produces, so the read and write overrides must
 * be changed together.
 */
using System;
using System.Linq;
using System.Xml;

using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration.Persistency;

using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Configuration.Common
{
    #region Persistency records.

    public class BacnetObjectPersistencyRecord : PersistencyRecord
    {
        /// <summary>
        /// Set by the first constructor, or by ReadPropertiesFromXml during a load. A record made
        /// with the parameterless constructor has null here until that load runs.
        /// </summary>
        public BacnetObjectResource Object { get; private set; }

        public BacnetObjectPersistencyRecord( BacnetObjectResource obj )
        {
            Object = obj;
            // ObjectType.ToString gives the enum name, so an AnalogValue object with Index 3 gets
            // the owner id "AnalogValue/3".
            OwnerId = string.Format( "{0}/{1}", Object.ObjectType.ToString(), Object.Index );
        }

        /// <summary>
        /// Used when records are rebuilt from XML. Object and the subclasses' persist flags keep
        /// their defaults until ReadPropertiesFromXml runs.
        /// </summary>
        public BacnetObjectPersistencyRecord()
            : base()
        {
        }

        protected override bool ReadPropertiesFromXml( PersistencyManagementService service, XmlNode node )
        {
            // The base call must run first because OwnerId is split right after it.
            base.ReadPropertiesFromXml( service, node );

            // RemoveEmptyEntries drops empty pieces, so "AnalogValue//3" still yields the two
            // parts "AnalogValue" and "3".
            string[] ownerIdParts = OwnerId.Split( new char[] { '/' }, StringSplitOptions.RemoveEmptyEntries );
            // An owner id without a '/' makes ownerIdParts[1] throw, and an unknown type name makes
            // Enum.Parse throw.
            ObjectType type = (ObjectType)Enum.Parse( typeof( ObjectType ), ownerIdParts[0] );
            int index = int.Parse( ownerIdParts[1] );

            // The lookup uses the index plus one, so "AnalogValue/3" asks the ResourceManager for
            // AnalogValue 4. The cast on the next line throws InvalidCastException if the resource
            // found is not a BacnetObjectResource.
            var resourceToRead = service.Emulator.GetService<ResourceManager>().GetResource( type, index + 1 );
            Object = (BacnetObjectResource)resourceToRead;

            if (Object != null)
            {
                ReadBacnetObjectProperties(Object, node);
            }

            // A resource that is not found skips the property restore and makes the method report
            // false.
            return null != Object;
        }

        /// <summary>
        /// ReadPropertiesFromXml passes Object as resource, so the base body's use of Object and
        /// the subclasses' use of either one refer to the same instance.
        /// </summary>
        protected virtual void ReadBacnetObjectProperties(BacnetObjectResource resource, XmlNode node)
        {
            var outOfServiceNode = node.SelectSingleNode("OutOfService");
            if (outOfServiceNode != null)
            {
                // If StandardObject is null or has no OutOfService property, the saved element is
                // ignored.
                var outOfService = Object.StandardObject?.Properties.GetPropertyFromIdentifier(PropertyIdentifier.OutOfService);
                if (outOfService != null)
                {
                    // Convert.ToBoolean accepts "True" or "False" in any letter case and throws
                    // FormatException on any other text.
                    outOfService.Value = Convert.ToBoolean(outOfServiceNode.InnerText);
                }
            }
        }

        protected override void WritePropertiesToXml( XmlWriter writer )
        {
            base.WritePropertiesToXml( writer );

            // OutOfService is written only when the standard object exposes it, so a later load
            // finds the element only for those objects.
            var outOfService = Object.StandardObject?.Properties.GetPropertyFromIdentifier(PropertyIdentifier.OutOfService);
            if (outOfService != null)
            {
                writer.WriteElementString("OutOfService", Convert.ToString(outOfService.Value));
            }
        }
    }

    public class BacnetCommandableMultistateObjectPersistencyRecord : BacnetObjectPersistencyRecord
    {
        /// <summary>
        /// Affects writing only. Priority16 is saved when this is true, but it is read back
        /// whenever the element is present. A record made by the parameterless constructor keeps
        /// this false.
        /// </summary>
        bool m_Persist16;

        public BacnetCommandableMultistateObjectPersistencyRecord( BacnetObjectResource obj, bool persist16 )
            : base( obj )
        {
            m_Persist16 = persist16;
        }

        public BacnetCommandableMultistateObjectPersistencyRecord()
            : base()
        {
        }

        /// <summary>
        /// Slots are restored in the order 1, 8, 16, and the priority number is passed as the third
        /// argument of WriteProperty. int.Parse throws on text that is not an integer.
        /// </summary>
        protected override void ReadBacnetObjectProperties(BacnetObjectResource resource, XmlNode node)
        {
            base.ReadBacnetObjectProperties(resource, node);

            var priority1 = node.SelectSingleNode("Priority1");
            var priority8 = node.SelectSingleNode("Priority8");
            var priority16 = node.SelectSingleNode("Priority16");

            if (priority1 != null)
            {
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 1, int.Parse(priority1.InnerText));
            }
            if (priority8 != null)
            {
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 8, int.Parse(priority8.InnerText));
            }
            if (priority16 != null)
            {
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 16, int.Parse(priority16.InnerText));
            }
        }

        protected override void WritePropertiesToXml( XmlWriter writer )
        {
            base.WritePropertiesToXml( writer );

            // Priorities is indexed from zero, so slots 0, 7 and 15 hold priorities 1, 8 and 16.
            PriorityArray priorityArray = (PriorityArray)Object.StandardObject.Properties.GetPropertyFromIdentifier( PropertyIdentifier.PriorityArray ).Value;
            if (priorityArray != null)
            {
                if (!priorityArray.Priorities[0].UnsignedProperty.IsNull)
                {
                    // CultureInfo("") is the invariant culture, so the text does not change with
                    // the machine's regional settings.
                    writer.WriteElementString( "Priority1", priorityArray.Priorities[0].Unsigned.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (!priorityArray.Priorities[7].UnsignedProperty.IsNull)
                {
                    writer.WriteElementString( "Priority8", priorityArray.Priorities[7].Unsigned.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (m_Persist16 && !priorityArray.Priorities[15].UnsignedProperty.IsNull)
                {
                    writer.WriteElementString( "Priority16", priorityArray.Priorities[15].Unsigned.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
            }
        }
    }

    public class BacnetCommandableBinaryObjectPersistencyRecord : BacnetObjectPersistencyRecord
    {
        bool m_Persist16;
        bool m_PersistBinaryStats;

        public BacnetCommandableBinaryObjectPersistencyRecord( BacnetObjectResource obj, bool persist16, bool persistBinaryStats )
            : base( obj )
        {
            m_Persist16 = persist16;
            m_PersistBinaryStats = persistBinaryStats;
        }

        public BacnetCommandableBinaryObjectPersistencyRecord()
            : base()
        {
        }

        protected override void ReadBacnetObjectProperties(BacnetObjectResource resource, XmlNode node)
        {
            base.ReadBacnetObjectProperties(resource, node);
            var priority1 = node.SelectSingleNode("Priority1");
            var priority8 = node.SelectSingleNode("Priority8");
            var priority16 = node.SelectSingleNode("Priority16");
            var changeOfStateCount = node.SelectSingleNode("ChangeOfStateCount");
            var elapsedActiveTime = node.SelectSingleNode("ElapsedActiveTime");

            if (priority1 != null)
            {
                // bool.Parse accepts the "True"/"False" text the writer produces, in any letter
                // case.
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 1, bool.Parse(priority1.InnerText));
            }
            if (priority8 != null)
            {
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 8, bool.Parse(priority8.InnerText));
            }
            if (priority16 != null)
            {
                Object.WriteProperty(PropertyIdentifier.PresentValue, -1, 16, bool.Parse(priority16.InnerText));
            }
            if (changeOfStateCount != null)
            {
                // The statistics are restored whenever their elements exist, whatever
                // m_PersistBinaryStats holds. Convert.ToUInt32 throws on negative or non-numeric
                // text.
                Object.WriteProperty(PropertyIdentifier.ChangeOfStateCount, -1, -1, Convert.ToUInt32(changeOfStateCount.InnerText));
            }
            if (elapsedActiveTime != null)
            {
                Object.WriteProperty(PropertyIdentifier.ElapsedActiveTime, -1, -1, Convert.ToUInt32(elapsedActiveTime.InnerText));
            }
        }

        protected override void WritePropertiesToXml( XmlWriter writer )
        {
            base.WritePropertiesToXml( writer );

            PriorityArray priorityArray = (PriorityArray)Object.StandardObject.Properties.GetPropertyFromIdentifier( PropertyIdentifier.PriorityArray ).Value;
            if (priorityArray != null)
            {
                if (!priorityArray.Priorities[0].BooleanProperty.IsNull)
                {
                    writer.WriteElementString( "Priority1", priorityArray.Priorities[0].Boolean.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (!priorityArray.Priorities[7].BooleanProperty.IsNull)
                {
                    writer.WriteElementString( "Priority8", priorityArray.Priorities[7].Boolean.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (m_Persist16 && !priorityArray.Priorities[15].BooleanProperty.IsNull)
                {
                    writer.WriteElementString( "Priority16", priorityArray.Priorities[15].Boolean.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
            }

            if (m_PersistBinaryStats == true)
            {
                // The value from ReadProperty is written with its default ToString and read back
                // with Convert.ToUInt32, so it has to format as a plain unsigned integer.
                writer.WriteElementString("ChangeOfStateCount", Object.ReadProperty(PropertyIdentifier.ChangeOfStateCount, -1).ToString());
                writer.WriteElementString("ElapsedActiveTime", Object.ReadProperty(PropertyIdentifier.ElapsedActiveTime, -1).ToString());
            }
        }
    }

    public class BacnetCommandableAnalogObjectPersistencyRecord : BacnetObjectPersistencyRecord
    {
        bool m_Persist16;

        public BacnetCommandableAnalogObjectPersistencyRecord( BacnetObjectResource obj, bool persist16 )
            : base( obj )
        {
            m_Persist16 = persist16;
        }

        public BacnetCommandableAnalogObjectPersistencyRecord()
            : base()
        {
        }

        /// <summary>
        /// float.Parse here uses the invariant culture, as the writer does. A decimal point
        /// therefore reads the same under a comma-decimal culture.
        /// </summary>
        protected override void ReadBacnetObjectProperties(BacnetObjectResource resource, XmlNode node)
        {
            base.ReadBacnetObjectProperties(resource, node);
            var priority1 = node.SelectSingleNode("Priority1");
            var priority8 = node.SelectSingleNode("Priority8");
            var priority16 = node.SelectSingleNode("Priority16");

            if (priority1 != null)
            {
                resource.WriteProperty(PropertyIdentifier.PresentValue, -1, 1, float.Parse(priority1.InnerText, System.Globalization.CultureInfo.InvariantCulture));
            }
            if (priority8 != null)
            {
                resource.WriteProperty(PropertyIdentifier.PresentValue, -1, 8, float.Parse(priority8.InnerText, System.Globalization.CultureInfo.InvariantCulture));
            }
            if (priority16 != null)
            {
                resource.WriteProperty(PropertyIdentifier.PresentValue, -1, 16, float.Parse(priority16.InnerText, System.Globalization.CultureInfo.InvariantCulture));
            }
        }

        protected override void WritePropertiesToXml( XmlWriter writer )
        {
            base.WritePropertiesToXml( writer );
            BacnetProperty prop = Object.StandardObject.Properties.GetPropertyFromIdentifier( PropertyIdentifier.PriorityArray );
            // When the object has no PriorityArray property, no priority elements are written.
            if (prop != null)
            {
                PriorityArray priorityArray = (PriorityArray)prop.Value;
                if (!priorityArray.Priorities[0].RealProperty.IsNull)
                {
                    // Formatted invariantly, so 21.5 is written as "21.5" and parses back through
                    // the invariant float.Parse in the reader.
                    writer.WriteElementString( "Priority1", priorityArray.Priorities[0].Real.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (!priorityArray.Priorities[7].RealProperty.IsNull)
                {
                    writer.WriteElementString( "Priority8", priorityArray.Priorities[7].Real.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
                if (m_Persist16 && !priorityArray.Priorities[15].RealProperty.IsNull)
                {
                    writer.WriteElementString( "Priority16", priorityArray.Priorities[15].Real.ToString( new System.Globalization.CultureInfo( "" ) ) );
                }
            }
        }
    }

    #endregion
}
