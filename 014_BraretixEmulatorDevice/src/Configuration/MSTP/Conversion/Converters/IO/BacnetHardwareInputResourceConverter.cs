/*
 * Builds the XML configuration of one hardware input from its raw memory-map record, adding every
 * element itself without calling the base SetupConfig. Fixed big-endian offsets give the name, COV
 * timings, object type and default value, and the type byte chooses the extra fields. The type
 * byte also sets m_Category, so Category only reflects the record after SetupConfig has run. Event
 * settings come last and only for devices that support alarms.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.MSTP.Conversion.Extensions;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;
using Braretix.Shared.Tools;
using System;
using System.IO;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO
{
    [MemoryMapEntry("HardwareInput")]
    public class BacnetHardwareInputResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "HardwareInput";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // For example, Index 3 gives hi3.xml under hardwareinputs.
                return Path.Combine("hardwareinputs", string.Format("hi{0}.xml", Index));
            }
        }

        public StateTextHelper StateTextHelper { get; set; }

        private SignalCategoryEnum m_Category;

        protected override SignalCategoryEnum Category
        {
            get
            {
                return m_Category;
            }
        }

        protected override ObjectType BacnetObjectType
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Event settings start just past the 16-bit state text count at bytes 329 and 330.
        /// </summary>
        protected override int EventNotificationStartPosition { get; } = 331;

        public BacnetHardwareInputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            // Add Object Name
            configuration.Add(new XElement("ObjectName", GetCleanText(Data, 287, 32)));

            // Add COV Timings
            configuration.Add(new XElement("CovMaxSendTime", BinaryConverter.ToUInt16(Data, 320, Endianness.BigEndian)));
            configuration.Add(new XElement("CovMinSendTime", BinaryConverter.ToUInt16(Data, 322, Endianness.BigEndian)));
            // The increment is a 4-byte big-endian float at bytes 324 to 327, ending just before
            // the type byte at 328.
            configuration.Add(new XElement("CovIncrement", BinaryConverter.ToSingle(Data, 324, Endianness.BigEndian)));

            // Add Object Identifier
            var objectType = Data[328] == 2 ? ObjectType.MultiStateInput :
                Data[328] == 1 ? ObjectType.BinaryInput : ObjectType.AnalogInput;
            // Byte 328 set to 2 gives MultiStateInput, 1 gives BinaryInput, and any other value
            // gives AnalogInput. The identifier joins the enum name and Index with a comma, for
            // example AnalogInput,3.
            configuration.Add(new XElement("ObjectIdentifier", string.Format("{0},{1}", objectType, Index)));

            // Every type stores its default as a big-endian float at byte 27; the binary and
            // multistate types round it to an integer below.
            var defaultValue = BinaryConverter.ToSingle(Data, 27, Endianness.BigEndian);
            if (objectType == ObjectType.AnalogInput)
            {
                m_Category = SignalCategoryEnum.Analog;
                configuration.Add(new XElement("Units", UnitsManager.GetUnit((EngineeringUnits)Data[319])?.Name));
                configuration.Add(new XElement("Default", defaultValue));
            }
            else if (objectType == ObjectType.BinaryInput)
            {
                m_Category = SignalCategoryEnum.Binary;
                // Convert.ToInt32 rounds to the nearest integer with halves going to even, so 0.5
                // gives 0 and 1.6 gives 2. NaN or out-of-range values throw OverflowException.
                configuration.Add(new XElement("Default", Convert.ToInt32(defaultValue)));
                // Only bit 0 of byte 2 is read: 0x03 gives true and 0x02 gives false.
                configuration.Add(new XElement("ReverseAction", Convert.ToBoolean(Data[2] & (byte)1)));
            }
            else if (objectType == ObjectType.MultiStateInput)
            {
                m_Category = SignalCategoryEnum.MultiState;
                // Add defult value
                var defaultStateValue = Convert.ToInt32(defaultValue);
                configuration.Add(new XElement("Default", defaultStateValue));
                //Add StateTexts
                var totalStateTexts = BinaryConverter.ToUInt16(Data, 329, Endianness.BigEndian);
                // The 16-bit count at bytes 329 and 330 and the rounded default go to
                // BuildStateTextList to produce the StateText content.
                configuration.Add(new XElement("StateText", this.BuildStateTextList(defaultStateValue, totalStateTexts)));
            }
            else
            {
                return;
            }

            // Event settings follow all the type-specific elements, and devices without alarm
            // support get none.
            if (Emulator.DoesDeviceSupportRequirements("alarms"))
            {
                SetupEventConfig(configuration);
            }
        }
    }
}
