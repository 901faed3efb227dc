/*
 * Builds the XML configuration of one hardware output from its raw memory-map record, adding every
 * element itself without going through the base SetupConfig. Fixed big-endian offsets give the
 * name, COV timings, object type and default value. The type byte chooses the extra fields and
 * sets m_Category, so Category only reflects the record once SetupConfig has run. Event settings
 * come last and only for devices that support alarms.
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
    [MemoryMapEntry("HardwareOutput")]
    public class BacnetHardwareOutputResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "HardwareOutput";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // For example, Index 2 gives ho2.xml under hardwareoutputs.
                return Path.Combine("hardwareoutputs", string.Format("ho{0}.xml", Index));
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
        /// Event settings start right after the 16-bit state text count at bytes 63 and 64.
        /// </summary>
        protected override int EventNotificationStartPosition { get; } = 65;

        public BacnetHardwareOutputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            // Add Object Name
            configuration.Add(new XElement("ObjectName", GetCleanText(Data, 20, 32)));

            // Add COV Timings
            configuration.Add(new XElement("CovMaxSendTime", BinaryConverter.ToUInt16(Data, 53, Endianness.BigEndian)));
            configuration.Add(new XElement("CovMinSendTime", BinaryConverter.ToUInt16(Data, 55, Endianness.BigEndian)));
            // The COV fields are max time at 53 to 54, min time at 55 to 56 and a float increment
            // at 57 to 60, all big-endian, ending before the type byte at 61.
            configuration.Add(new XElement("CovIncrement", BinaryConverter.ToSingle(Data, 57, Endianness.BigEndian)));

            // Add Object Identifier
            var objectType = Data[61] == 2 ? ObjectType.MultiStateOutput :
                Data[61] == 1 ? ObjectType.BinaryOutput : ObjectType.AnalogOutput;
            // Byte 61 set to 2 gives MultiStateOutput, 1 gives BinaryOutput, and any other value
            // gives AnalogOutput; for example, Index 4 of a binary output gives BinaryOutput,4.
            configuration.Add(new XElement("ObjectIdentifier", string.Format("{0},{1}", objectType, Index)));

            // The default is a big-endian float at bytes 16 to 19, just before the 32-byte name at
            // 20.
            var defaultValue = BinaryConverter.ToSingle(Data, 16, Endianness.BigEndian);
            if (objectType == ObjectType.AnalogOutput)
            {
                m_Category = SignalCategoryEnum.Analog;
                // The units byte at 52 follows the 32-byte name. A null unit leaves Units empty.
                configuration.Add(new XElement("Units", UnitsManager.GetUnit((EngineeringUnits)Data[52])?.Name));
                // Analog outputs write their default as RelinquishDefault, not Default.
                configuration.Add(new XElement("RelinquishDefault", defaultValue));
            }
            else if (objectType == ObjectType.BinaryOutput)
            {
                m_Category = SignalCategoryEnum.Binary;
                // Convert.ToInt32 rounds halves to even, so 1.5 gives 2 and 2.5 also gives 2.
                // Unlike the input converter, no ReverseAction is written.
                configuration.Add(new XElement("Default", Convert.ToInt32(defaultValue)));
            }
            else if (objectType == ObjectType.MultiStateOutput)
            {
                m_Category = SignalCategoryEnum.MultiState;
                // Add defult value
                var defaultStateValue = Convert.ToInt32(defaultValue);
                configuration.Add(new XElement("Default", defaultStateValue));
                //Add StateTexts
                var totalStateTexts = BinaryConverter.ToUInt16(Data, 63, Endianness.BigEndian);
                // The count is read big-endian from bytes 63 and 64.
                configuration.Add(new XElement("StateText", this.BuildStateTextList(defaultStateValue, totalStateTexts)));
            }
            else
            {
                return;
            }

            if (Emulator.DoesDeviceSupportRequirements("alarms"))
            {
                SetupEventConfig(configuration);
            }
        }
    }
}
