/*
 * Turns one memory-map block of module data into one XML resource per com sensor input. The
 * generator constructor cuts the block into equal slices, one for each sensor the device template
 * allows, and gives each slice its own converter with a running index. WriteResource then writes
 * the sensors in slice order. Each converter sets its signal category only inside
 * OnWritingConfiguration, so Category, BacnetObjectType and the units step in SetupConfig depend
 * on that step having run first and returned true.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;
using Braretix.Shared.Tools;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO
{
    [MemoryMapEntry("SmartVueModule")]
    public class BacnetComSensorInputResourceGenerator : ResourceConverter
    {
        /// <summary>
        /// Holds one converter per sensor slice, added and later written in slice order.
        /// </summary>
        private List<BacnetComSensorInputResourceConverter> m_ComSensorConverters = new List<BacnetComSensorInputResourceConverter>();
        /// <summary>
        /// Bytes per sensor are 60 when the device supports alarms and 42 otherwise. The 18 extra
        /// bytes sit after offset 42, where EventNotificationStartPosition points.
        /// </summary>
        private readonly int PayLoadLength;

        public BacnetComSensorInputResourceGenerator(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
                    : base(emulator, fileService, data, index)
        {
            PayLoadLength = emulator.DoesDeviceSupportRequirements("Alarms")
                ? 60
                : 42;
            var comSensorNumber = emulator.DeviceTemplate.GetComponentMaximumQuantity("SmartVueInput");
            for (var i = 0; i < comSensorNumber; i++)
            {
                var singleComSensorData = new byte[PayLoadLength];
                // Byte 0 of the block is skipped, so sensor i starts at 1 + i * PayLoadLength;
                // with 42-byte payloads, sensor 2 takes bytes 85 to 126. The block must hold at
                // least 1 + count * PayLoadLength bytes, or Array.Copy throws.
                Array.Copy(data, 1 + (i * PayLoadLength), singleComSensorData, 0, PayLoadLength);
                // Indexes run on from block to block. With 4 sensors per block, block index 2
                // gives sensors 5 to 8, which become BACnet instances 5005 to 5008.
                m_ComSensorConverters.Add(new BacnetComSensorInputResourceConverter(emulator, fileService, singleComSensorData, (index - 1) * comSensorNumber + (i + 1)));
            }
        }

        public override void WriteResource()
        {
            foreach (var converter in m_ComSensorConverters)
            {
                converter.WriteResource();
            }
        }
    }

    public class BacnetComSensorInputResourceConverter : BacnetObjectResourceConverter
    {        
        private SignalCategoryEnum m_Category;

        protected override string ResourceTypeName
        {
            get
            {
                return "ComSensorInput";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // For example, Index 5 gives comsensorinput5.xml under comsensors.
                return Path.Combine("comsensors", string.Format("comsensorinput{0}.xml", Index));
            }
        }

        protected override SignalCategoryEnum Category
        {
            get
            {
                return m_Category;
            }
        }

        protected override int EventNotificationStartPosition
        {
            get
            {
                return 42;
            }
        }

        protected override ObjectType BacnetObjectType
        {
            get
            {
                // This only reflects the slice once OnWritingConfiguration has set m_Category; any
                // category other than these three throws NotSupportedException.
                switch (Category)
                {
                    case SignalCategoryEnum.Analog:
                        return ObjectType.AnalogInput;

                    case SignalCategoryEnum.Binary:
                        return ObjectType.BinaryInput;

                    case SignalCategoryEnum.MultiState:
                        return ObjectType.MultiStateInput;

                    default:
                        throw new NotSupportedException(string.Format("{0} is not supported object type on ComSensor for resource {1}", Category, Index));
                }
            }
        }

        protected override int BacnetObjectInstance
        {
            get
            {
                return 5000 + Index;
            }
        }

        public BacnetComSensorInputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override bool OnWritingConfiguration(string filePath)
        {
            if (!base.OnWritingConfiguration(filePath))
            {
                return false;
            }

            // Byte 41 of the slice picks the category. Any value other than 0, 1 or 2 returns
            // false and leaves m_Category unchanged.
            switch (Data[41])
            {
                case 0:
                    m_Category = SignalCategoryEnum.Analog;
                    return true;
                case 1:
                    m_Category = SignalCategoryEnum.Binary;
                    return true;
                case 2:
                    m_Category = SignalCategoryEnum.MultiState;
                    return true;
                default:
                    return false;
            }
        }

        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);
            // Byte 32 is read as an engineering unit. If GetUnit returns null, the ?. operator
            // yields null and Units is added with no content.
            if (Category == SignalCategoryEnum.Analog)
            {
                // Add Units
                configuration.Add(new XElement("Units", UnitsManager.GetUnit((EngineeringUnits)((int)Data[32]))?.Name));
            }                
        }
    }
}
