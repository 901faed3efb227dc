/*
 * Writes one light or sunblind module input as a multistate BACnet input. Its record starts with a
 * destination address and an input number, and the BACnet settings follow from byte 2.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;
using Braretix.Shared.Tools;
using System.IO;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO
{
    [MemoryMapEntry("LightSunblindInput")]
    public class BacnetLightSunblindInputResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "LightSunblindInput";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // The file is named after the instance, not Index: Index 3 gives
                // moduleinput8113.xml.
                return Path.Combine("lightsunblind", string.Format("moduleinput{0}.xml", BacnetObjectInstance));
            }
        }

        protected override SignalCategoryEnum Category
        {
            get
            {
                return SignalCategoryEnum.MultiState;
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
                return ObjectType.MultiStateInput;
            }
        }

        protected override int BacnetObjectInstance
        {
            get
            {
                // Moves inputs into the 8110 range, so Index 1 becomes instance 8111.
                return 8110 + Index;
            }
        }

        public StateTextHelper StateTextHelper { get; set; }

        protected override int StartBacnetConfigIndex
        {
            get
            {
                // Bytes 0 and 1 hold the address and input number, so the BACnet block starts at
                // byte 2.
                return 2;
            }
        }

        public BacnetLightSunblindInputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);
            configuration.Add(new XElement("Address", Data[0])); // input destination address
            configuration.Add(new XElement("Input", Data[1])); // input destination number
        }

        protected override bool GetResourceHiddenFlag()
        {
            // The flag sits 41 bytes into the BACnet block, at record byte 43. A value of 0xFF
            // hides the resource, and any other value shows it.
            return Data[StartBacnetConfigIndex + 41] == byte.MaxValue;
        }
    }
}
