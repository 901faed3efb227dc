/*
 * Turns a light-output resource's raw memory map into an XML configuration file under
 * lightsunblind, reusing the shared BACnet object layout, which starts at byte 21 here. The byte
 * at 21 + 41 = 62 does two jobs. At 0xFF the resource counts as hidden, so the base deletes the
 * file and writes nothing. Otherwise it picks the BACnet object type used in the identifier.
 * SetupConfig must set that type before calling the base, and the instance number is the resource
 * index plus 8120.
 */
using System.IO;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.Configuration.MSTP.Conversion.Extensions;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration.MSTP;
using Braretix.Emulator.Device.DeviceEmulators;
using System;
using Braretix.Shared.Tools;
using Braretix.Emulator.Device.Configuration.Common;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO
{
    /// <summary>
    /// Represents a converter for BacnetLightOutput based on osi85 resources part 4.35 and higher
    /// </summary>
    [MemoryMapEntry("LightOutput")]
    public class BacnetLightOutputResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        /// <summary>
        /// Assigned only in SetupConfig; before that it holds the enum's default value.
        /// </summary>
        private ObjectType m_ObjectType;

        /// <inheritdoc/>
        protected override string ResourceTypeName => "LightOutput";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("lightsunblind", $"lightoutput{BacnetObjectInstance}.xml");

        /// <inheritdoc/>
        protected override SignalCategoryEnum Category => SignalCategoryEnum.Binary;

        /// <inheritdoc/>
        protected override int EventNotificationStartPosition => 42;

        /// <inheritdoc/>
        protected override ObjectType BacnetObjectType => this.m_ObjectType;

        /// <inheritdoc/>
        protected override int BacnetObjectInstance => 8120 + this.Index;

        /// <inheritdoc/>
        public StateTextHelper StateTextHelper { get; set; }

        /// <inheritdoc/>
        protected override int StartBacnetConfigIndex => 21;

        /// <summary>
        /// Instantiates a new instance of the <see cref="BacnetLightOutputResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public BacnetLightOutputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            var targetType = Data[this.StartBacnetConfigIndex + 41];
            // Byte 62 maps 2 to MultiStateOutput and 1 to BinaryOutput; any other value, for
            // example 0, gives AnalogOutput.
            this.m_ObjectType = targetType == 2 ? ObjectType.MultiStateOutput : (targetType == 1 ? ObjectType.BinaryOutput : ObjectType.AnalogOutput);

            // The base reads ObjectName from byte 21 and COV fields at 54, 56 and 58, then builds
            // ObjectIdentifier from m_ObjectType, so it must run after the type is set.
            base.SetupConfig(configuration);

            // Bytes 0 to 3 and 12 are written as plain byte values; FadeTime and RelinquishDefault
            // are big-endian floats at bytes 4 and 8.
            configuration.Add(new XElement("ExtensionBoxNumber", Data[0]));
            configuration.Add(new XElement("ExtensionBoxOutput", Data[1]));
            configuration.Add(new XElement("Type", Data[2]));
            configuration.Add(new XElement("RampDimmingManagement", Data[3]));
            configuration.Add(new XElement("FadeTime", BinaryConverter.ToSingle(Data, 4, Endianness.BigEndian)));
            configuration.Add(new XElement("RelinquishDefault", BinaryConverter.ToSingle(Data, 8, Endianness.BigEndian)));
            configuration.Add(new XElement("Options", Data[12]));
        }

        /// <inheritdoc/>
        protected override bool GetResourceHiddenFlag()
        {
            // Reads byte 62, so Data must hold at least 63 bytes.
            return this.Data[this.StartBacnetConfigIndex + 41] == 0xFF;
        }
    }
}
