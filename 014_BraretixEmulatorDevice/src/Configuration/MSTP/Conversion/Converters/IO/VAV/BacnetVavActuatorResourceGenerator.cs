/*
 * Splits one VAV actuator memory-map block into two resources: a damper position feedback analog
 * input and a damper actuator analog output, each with a fixed Index and file. The first 42 bytes
 * go to the feedback converter and the next 46 go to the actuator, whose four extra bytes hold its
 * relinquish default. WriteResource writes feedback first and then the actuator.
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
    [MemoryMapEntry("VavActuator")]
    public class BacnetVavActuatorResourceGenerator : ResourceConverter
    {
        #region Constants

        /// <summary>
        /// This is both the length of the feedback slice and the offset where the actuator slice
        /// starts.
        /// </summary>
        private const int PayLoadLength = 42;

        #endregion

        private BacnetDamperActuatorResourceConverter m_BacnetDamperActuatorResourceConverter;
        private BacnetDamperPositionFeedbackResourceConverter m_BacnetDamperPositionFeedbackResourceConverter;

        public BacnetVavActuatorResourceGenerator(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
            var DamperFeedbackData = new byte[PayLoadLength];
            // Feedback gets block bytes 0 to 41. The block must hold at least 88 bytes for both
            // copies, or Array.Copy throws.
            Array.Copy(data, 0, DamperFeedbackData, 0, PayLoadLength);
            m_BacnetDamperPositionFeedbackResourceConverter = new BacnetDamperPositionFeedbackResourceConverter(emulator, this.FileService, DamperFeedbackData, 106);

            var DamperActuatorData = new byte[46];
            // The actuator gets block bytes 42 to 87, renumbered from 0.
            Array.Copy(data, PayLoadLength, DamperActuatorData, 0, 46);
            m_BacnetDamperActuatorResourceConverter = new BacnetDamperActuatorResourceConverter(emulator, this.FileService, DamperActuatorData, 107);
        }

        public override void WriteResource()
        {
            m_BacnetDamperPositionFeedbackResourceConverter.WriteResource();
            m_BacnetDamperActuatorResourceConverter.WriteResource();
        }
    }

    public class BacnetDamperActuatorResourceConverter : BacnetObjectResourceConverter
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "DamperActuator";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // The actuator always writes vav/vav_actcommand.xml.
                return Path.Combine("vav", "vav_actcommand.xml");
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
                return ObjectType.AnalogOutput;
            }
        }

        /// <summary>
        /// Index is always 7, whatever the caller passes.
        /// </summary>
        public BacnetDamperActuatorResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, 7)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            // Units come from byte 32 of the actuator slice, which is byte 74 of the whole block.
            base.SetupConfig(configuration);

            // Add Units
            configuration.Add(new XElement("Units", Network.Data.Units.UnitsManager.GetUnit((Network.Data.Units.EngineeringUnits)Data[32])?.Name));
            // Bytes 42 to 45 of the actuator slice, bytes 84 to 87 of the block, are read as a
            // big-endian float.
            configuration.Add(new XElement("RelinquishDefault", BinaryConverter.ToSingle(Data, 42, Endianness.BigEndian)));
        }
    }

    public class BacnetDamperPositionFeedbackResourceConverter : BacnetObjectResourceConverter
    {
        protected override string ResourceTypeName
        {
            get
            {
                return "DamperPositionFeedback";
            }
        }

        protected override string ResourceFilePath
        {
            get
            {
                // The feedback always writes vav/vav_actpos.xml.
                return Path.Combine("vav", "vav_actpos.xml");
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
        /// Index is always 6, whatever the caller passes.
        /// </summary>
        public BacnetDamperPositionFeedbackResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, 6)
        {
        }

        protected override void SetupConfig(XElement configuration)
        {
            // Units come from byte 32, which is the same offset in the block because the feedback
            // slice starts at 0.
            base.SetupConfig(configuration);

            // Add Units
            configuration.Add(new XElement("Units", Network.Data.Units.UnitsManager.GetUnit((Network.Data.Units.EngineeringUnits)Data[32])?.Name));
        }
    }
}
