/*
 * Writes the VAV differential pressure sensor as an analog BACnet input, with its units, to one
 * fixed file.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Tools;
using System;
using System.IO;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO.VAV
{
    [MemoryMapEntry("VavDiffPressure")]
    public class BacnetPressureSensorResourceConverter : BacnetObjectResourceConverter
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "PressureSensor";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // Every instance writes the same path, vav/vav_diffpress.xml.
                return Path.Combine("vav", "vav_diffpress.xml");
            }
        }

        protected override SignalCategoryEnum Category
        {
            get
            {
                return SignalCategoryEnum.Analog;
            }
        }

        protected override int EventNotificationStartPosition
        {
            get
            {
                throw new NotSupportedException();
            }
        }

        protected override ObjectType BacnetObjectType
        {
            get
            {
                return ObjectType.AnalogInput;
            }
        }

        /// <summary>
        /// The index argument is not passed on, so Index is always 5.
        /// </summary>
        public BacnetPressureSensorResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, 5)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            // Units are added after the base elements. Byte 32 is read as an engineering unit, and
            // a null lookup leaves Units empty.
            base.SetupConfig(configuration);
            // Add Units
            configuration.Add(new XElement("Units", Network.Data.Units.UnitsManager.GetUnit((Network.Data.Units.EngineeringUnits)Data[32])?.Name));
        }
    }
}
