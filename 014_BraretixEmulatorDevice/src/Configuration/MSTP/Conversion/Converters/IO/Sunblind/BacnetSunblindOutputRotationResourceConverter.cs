/*
 * Describes a sunblind output as two analog outputs that share one record. The shared base class
 * fixes the object type, category, file name, units and hidden flag. The two subclasses differ in
 * where their BACnet block starts and in the time value they add, and rotation also uses an
 * instance one higher. The base reads StartBacnetConfigIndex and BacnetObjectInstance through
 * overrides, so each subclass's values reach its file name, units, hidden flag and ResourceNumber.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;
using Braretix.Network.Data.Units;
using Braretix.Shared.Tools;
using System.IO;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO.Sunblind
{
    public class BacnetSunblindOutputRotationResourceConverter : BacnetSunblindOutputResourceConverter
    {
        protected override int StartBacnetConfigIndex
        {
            get
            {
                // Rotation's BACnet block starts at byte 107, which puts its units byte at 139 and
                // its hidden flag at 148.
                return 107;
            }
        }

        protected override int BacnetObjectInstance
        {
            get
            { // To avoid conflicts with the translation object
                // For example, with Index 2 translation is instance 3011 and rotation is 3012.
                return base.BacnetObjectInstance + 1;
            }
        }

        public BacnetSunblindOutputRotationResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);
            // Rotation time is a big-endian 32-bit value at bytes 20 to 23.
            configuration.Add(new XElement("RotationTime", BinaryConverter.ToUInt32(Data, 20, Endianness.BigEndian)));            
        }
    }

    public class BacnetSunblindOutputTranslationResourceConverter : BacnetSunblindOutputResourceConverter
    {
        protected override int StartBacnetConfigIndex
        {
            get
            {
                // Translation's block starts at byte 65, which puts its units at 97 and its hidden
                // flag at 106.
                return 65;
            }
        }

        public BacnetSunblindOutputTranslationResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);
            // Translation time is a big-endian 32-bit value at bytes 3 to 6.
            configuration.Add(new XElement("TranslationTime", BinaryConverter.ToUInt32(Data, 3, Endianness.BigEndian)));
        }
    }

    public class BacnetSunblindOutputResourceConverter : BacnetObjectResourceConverter
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "SunblindOutput";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // The virtual instance is used here, so translation and rotation get separate
                // files, such as sunblindoutput3011.xml and sunblindoutput3012.xml.
                return Path.Combine("lightsunblind", string.Format("sunblindoutput{0}.xml", BacnetObjectInstance));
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
                throw new System.NotSupportedException();
            }
        }

        protected override ObjectType BacnetObjectType
        {
            get
            {
                return ObjectType.AnalogOutput;
            }
        }

        protected override int BacnetObjectInstance
        {
            get
            {
                // Each module index gets a block of ten numbers: Index 1 gives 3001 and Index 3
                // gives 3021.
                return 3000 + ((Index - 1) * 10) + 1;
            }
        }

        public BacnetSunblindOutputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);
            // Add Units
            configuration.Add(new XElement("Units", UnitsManager.GetUnit((EngineeringUnits)Data[StartBacnetConfigIndex + 32])?.Name));

            // Overwrites ResourceNumber with the instance. This needs base.SetupConfig to have
            // added that element, because Element returns null otherwise and SetValue would throw.
            configuration.Element("ResourceNumber").SetValue(BacnetObjectInstance);
        }

        protected override bool GetResourceHiddenFlag()
        {
            // A value of 0xFF, 41 bytes past the block start, hides the resource.
            return Data[StartBacnetConfigIndex + 41] == byte.MaxValue;
        }
    }
}
