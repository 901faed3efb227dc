using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

using Braretix.Shared.Tools;

using Braretix.Network.Data.Bacnet;

using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.MSTP.Conversion.Extensions;

using Braretix.Emulator.Device.Model.Services.FileSystem;
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration.MSTP;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters
{
    /// <summary>
    /// Represents a converter for hardware floating outputs
    /// </summary>
    [MemoryMapEntry("HardwareOutputFloating")]
    public class FloatingOutputResourceConverter : ResourceConfigurationConverter
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "FloatingOutput";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("floatings", $"fo{this.Index}.xml");

        /// <summary>
        /// Instantiate a new instance of the <see cref="FloatingOutputResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public FloatingOutputResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);

            // Output numbers are stored from 0 in the memory map and written from 1, so a byte of
            // 0 becomes "1".
            configuration.Add(
                new XElement("CloseOutput", (Data[0] + 1).ToString())
            );

            configuration.Add(
                new XElement("OpenOutput", (Data[1] + 1).ToString())
            );
        }
    }

    /// <summary>
    /// Represents a resource converter for raw Pid window memory map
    /// </summary>
    [MemoryMapEntry("Pid")]
    public class BacnetPidLoopResourceConverter : ResourceConfigurationConverter
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "PidLoop";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("pids", $"pid{this.Index}.xml");

        /// <summary>
        /// Initiates a new instance of the <see cref="BacnetPidLoopResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">THe data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public BacnetPidLoopResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override bool OnWritingConfiguration(string filePath)
        {
            // A 0xFF at offset 66, or a single 0xFF byte, marks the loop as hidden; its file is
            // removed and nothing is written.
            if ((Data.Length >= 67 && Data[66] == 0xFF) || (Data.Length == 1 && Data[0] == 0xFF))
            {
                try
                {
                    // Deletion blocks on the task; any failure, such as a missing file, is
                    // swallowed so a hidden loop never stops the conversion.
                    this.FileService.DeleteFile(filePath).Wait();
                }
                catch (Exception)
                {

                }
                return false;
            }

            return true;
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            // All multi-byte fields are big-endian; the reads up to offset 62 need at least 66
            // bytes of data.
            configuration.Add(new XElement("ProportionalConstant", BinaryConverter.ToSingle(Data, 0, Endianness.BigEndian)));
            configuration.Add(new XElement("IntegralConstant", BinaryConverter.ToSingle(Data, 4, Endianness.BigEndian)));
            configuration.Add(new XElement("DerivativeConstant", BinaryConverter.ToSingle(Data, 8, Endianness.BigEndian)));
            configuration.Add(new XElement("LoopDeadband", BinaryConverter.ToSingle(Data, 12, Endianness.BigEndian)));
            configuration.Add(new XElement("Bias", BinaryConverter.ToSingle(Data, 16, Endianness.BigEndian)));
            configuration.Add(new XElement("RampTime", BinaryConverter.ToUInt16(Data, 20, Endianness.BigEndian)));
            configuration.Add(new XElement("SaturationTime", BinaryConverter.ToUInt16(Data, 22, Endianness.BigEndian)));
            // Bit 0 of byte 24 selects the action, bit 1 the low saturation limit and bit 2 the
            // high one.
            configuration.Add(new XElement("Action", ((Braretix.Network.Data.Bacnet.Action)(Data[24] & 0x01)).ToString()));
            configuration.Add(new XElement("SaturationLowLimitEnable", Convert.ToBoolean((Data[24] & 0x02)).ToString()));
            configuration.Add(new XElement("SaturationHighLimitEnable", Convert.ToBoolean((Data[24] & 0x04)).ToString()));
            // The name occupies 32 bytes from offset 25, with NUL padding removed.
            configuration.Add(new XElement("ObjectName", GetCleanText(Data, 25, 32)));
            configuration.Add(new XElement("ObjectIdentifier", $"{ObjectType.Loop},{this.Index}"));
            configuration.Add(new XElement("ObjectUnits", Data[57]));
            configuration.Add(new XElement("CovMaxSendTime", BinaryConverter.ToUInt16(Data, 58, Endianness.BigEndian)));
            configuration.Add(new XElement("CovMinSendTime", BinaryConverter.ToUInt16(Data, 60, Endianness.BigEndian)));
            configuration.Add(new XElement("CovIncrement", BinaryConverter.ToSingle(Data, 62, Endianness.BigEndian)));
        }
    }

    /// <summary>
    /// Represents a base <see cref="ResourceConfigurationConverter"/> for BACnet objects based on ASAP osi85 4.35+
    /// </summary>
    public abstract class BacnetObjectResourceConverter : ResourceConfigurationConverter
    {
        /// <summary>
        /// Gets the category of the BACnet object this converter represents
        /// </summary>
        protected abstract SignalCategoryEnum Category { get; }

        /// <summary>
        /// Gets the raw memory map start position of the event notification
        /// </summary>
        protected abstract int EventNotificationStartPosition { get; }

        /// <summary>
        /// Gets the BacnetObjectType associated to this converter
        /// </summary>
        protected abstract ObjectType BacnetObjectType { get; }

        /// <summary>
        /// Gets the BacnetObjectInstance of this bacnet object converter
        /// </summary>
        protected virtual int BacnetObjectInstance => this.Index;

        /// <summary>
        /// Gets the index of the start of the BACnet object in the raw data of the resource converter
        /// </summary>
        protected virtual int StartBacnetConfigIndex { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="BacnetObjectResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public BacnetObjectResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override bool OnWritingConfiguration(string filePath)
        {
            // A hidden resource has its existing file deleted so that no stale configuration stays
            // behind.
            if (GetResourceHiddenFlag())
            {
                try
                {
                    this.FileService.DeleteFile(filePath).Wait();
                }
                catch (Exception ex)
                {
                    LoggingProvider.BacnetMSTP.Debug($"An error occured while writing configuration on resource {this.Index}", ex);
                }
                // Returning false stops WriteResource before any document is built.
                return false;
            }

            return true;
        }

        protected virtual bool GetResourceHiddenFlag()
        {
            // A 0xFF at offset 41, or a single 0xFF byte, marks the resource as hidden; shorter
            // data is otherwise treated as visible.
            return (Data.Length >= 42 && Data[41] == 0xFF) || (Data.Length == 1 && Data[0] == 0xFF);
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            // Layout relative to StartBacnetConfigIndex: 32-byte name, one byte skipped, then COV
            // max at +33, COV min at +35 and the COV increment float at +37.
            configuration.Add(new XElement("ObjectName", GetCleanText(Data, StartBacnetConfigIndex, 32)));
            configuration.Add(new XElement("CovMaxSendTime", BinaryConverter.ToUInt16(Data, StartBacnetConfigIndex + 33, Endianness.BigEndian)));
            configuration.Add(new XElement("CovMinSendTime", BinaryConverter.ToUInt16(Data, StartBacnetConfigIndex + 35, Endianness.BigEndian)));
            configuration.Add(new XElement("CovIncrement", BinaryConverter.ToSingle(Data, StartBacnetConfigIndex + 37, Endianness.BigEndian)));
            configuration.Add(new XElement("ObjectIdentifier", $"{this.BacnetObjectType},{this.BacnetObjectInstance}"));

            // Event settings are written only when the emulated device supports alarms.
            if(Emulator.DoesDeviceSupportRequirements("alarms")) 
                SetupEventConfig(configuration);
        }

        /// <summary>
        /// Sets up the event configration part of the resource configuration in the specified root XML document
        /// </summary>
        /// <param name="configuration">The root XML document to set up</param>
        protected void SetupEventConfig(XElement configuration)
        {
            // Resources without a category carry no event block.
            if (Category == SignalCategoryEnum.Disconnected)
                return;

            configuration.Add(new XElement("TimeDelay", BinaryConverter.ToUInt16(Data, this.EventNotificationStartPosition, Endianness.BigEndian)));
            configuration.Add(new XElement("NotificationClass", Data[this.EventNotificationStartPosition + 2]));
            // A notification class of 0xFF disables event detection; the raw 0xFF is still written
            // as NotificationClass.
            configuration.Add(new XElement("EventDetectionEnable", Data[this.EventNotificationStartPosition + 2] != 0xFF));

            var eventEnable = Data[this.EventNotificationStartPosition + 15];
            // Bits 7, 6 and 5 of the flags byte give the three EventEnable values in that order,
            // e.g. 0xA0 gives "True,False,True".
            configuration.Add(new XElement("EventEnable", $"{(eventEnable & 0x80) != 0},{(eventEnable & 0x40) != 0},{(eventEnable & 0x20) != 0}"));
            configuration.Add(new XElement("NotifyType", (NotifyType)Data[this.EventNotificationStartPosition + 17]));

            switch (Category)
            {   
                case SignalCategoryEnum.Analog:
                    var limitEnable = Data[this.EventNotificationStartPosition + 16];
                    // Bit 7 is the first LimitEnable value and bit 6 the second.
                    configuration.Add(new XElement("LimitEnable", $"{(limitEnable & 0x80) != 0},{(limitEnable & 0x40) != 0}"));

                    configuration.Add(new XElement("HighLimit", BinaryConverter.ToSingle(Data, this.EventNotificationStartPosition + 3, Endianness.BigEndian)));
                    configuration.Add(new XElement("LowLimit", BinaryConverter.ToSingle(Data, this.EventNotificationStartPosition + 7, Endianness.BigEndian)));
                    configuration.Add(new XElement("DeadBand", BinaryConverter.ToSingle(Data, this.EventNotificationStartPosition + 11, Endianness.BigEndian)));
                    break;

                case SignalCategoryEnum.Binary:
                    // This call's result is not used here.
                    GetInactiveActiveText();

                    var alarmValue = BinaryConverter.ToSingle(Data, this.EventNotificationStartPosition + 3, Endianness.BigEndian);
                    // The alarm value is stored as a float and truncated, so any value in (-1, 1)
                    // means alarm on Inactive.
                    bool isAlarmOnInactive = (int)alarmValue == 0;
                    configuration.Add(new XElement("AlarmValue", isAlarmOnInactive ? BinaryPV.Inactive : BinaryPV.Active));
                    break;

                case SignalCategoryEnum.MultiState:
                    // Alarm values occupy 4 bytes from +3 and fault values 4 bytes from +7.
                    var alarmValues = GetBitFields(this.EventNotificationStartPosition + 3, Data);
                    configuration.Add(new XElement("AlarmValues", alarmValues.ToArray()));

                    var faultValues = GetBitFields(this.EventNotificationStartPosition + 7, Data);
                    configuration.Add(new XElement("FaultValues", faultValues.ToArray()));
                    break;
            }
        }

        /// <summary>
        /// Gets the inactive/active text for a BACnet binary object based on the state text helper configuration
        /// </summary>
        /// <returns>The inactive/active text for a BACnet binary object based on the state text instance</returns>
        protected Tuple<string, string> GetInactiveActiveText()
        {
            //default device behavior
            var Active = "Active";
            var Inactive = "Inactive";

            try
            {
                var document = ((ISupportStateText)this).StateTextHelper;
                if (document != null)
                {
                    // Byte 32 selects the enumeration; its first text is Inactive and the next is
                    // Active.
                    var startIndex = document.StateTextEnumerationList[Data[32]].StartIndex;
                    Inactive = document.StateTextList[startIndex];
                    Active = document.StateTextList[startIndex + 1];
                }
            }
            catch (Exception ex)
            {
                // On any lookup failure the "Inactive"/"Active" defaults are kept.
                LoggingProvider.BacnetMSTP.Debug($"** ERROR ** Could not load active/inactive text from state text helper for BacnetBinaryValue index={Index}", ex);
            }

            // Item1 is the inactive text and Item2 the active text.
            return Tuple.Create(Inactive, Active);
        }

        /// <summary>
        /// Gets the list of <see cref="XElement"/> containing the bit fields for a multi state value resource
        /// </summary>
        /// <param name="startPosition">The index in the raw data of the resource to start retrieving the bit fields</param>
        /// <param name="data">The raw data of the resource from which to retrieve the bit fields</param>
        /// <returns>The list of <see cref="XElement"/> containing the bit fields for a multi state value resource</returns>
        protected List<XElement> GetBitFields(int startPosition, byte[] data)
        {
            List<XElement> bitFields = new List<XElement>();
            // Reads exactly 4 bytes from startPosition, least significant bit first within each
            // byte.
            for (int b = 0; b < 4; ++b)
            {
                byte alarmField = data[startPosition + b];
                for (int i = 0; i < 8; ++i)
                {
                    // The mask is big-endian, so the value written is (3 - byte) * 8 + bit + 1,
                    // e.g. bit 2 of byte 2 gives 11; items are renumbered consecutively from Item1.
                    if ((alarmField & (1 << i)) != 0)
                        bitFields.Add(new XElement($"Item{bitFields.Count + 1}", (3 - b) * 8 + i + 1));
                }
            }

            return bitFields;
        }
    }

    /// <summary>
    /// Represents a converter for Timers raw memory map data
    /// </summary>
    [MemoryMapEntry("Timer")]
    public class TimerResourceConverter : ResourceConfigurationConverter
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "Timer";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("timers", $"t{this.Index}.xml");

        /// <summary>
        /// Instantiates a new instance of the <see cref="TimerResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The target <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The data resource index</param>
        public TimerResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);

            configuration.Add(
                new XElement("Direction", ((TimerDirection)Data[0]).ToString())
            );

            configuration.Add(
                new XElement("TimeBase", ((TimerTimeBase)Data[1]).ToString())
            );
        }
    }

    /// <summary>
    /// Represents a converter for BacnetMultiStateValue based on osi85 resources part 4.35 and higher
    /// </summary>
    [MemoryMapEntry("BacnetMultiStateValue")]
    public class BacnetMultiStateValueResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "MultiStateValue";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("multistatevalues", $"msv{this.Index}.xml");

        /// <inheritdoc/>
        protected override SignalCategoryEnum Category => SignalCategoryEnum.MultiState;

        /// <inheritdoc/>
        protected override int EventNotificationStartPosition => 43;

        /// <inheritdoc/>
        public StateTextHelper StateTextHelper { get; set; }

        /// <inheritdoc/>
        protected override ObjectType BacnetObjectType => ObjectType.MultiStateValue;

        /// <summary>
        /// Instantiates a new instance of the <see cref="BacnetMultiStateValueResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public BacnetMultiStateValueResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);

            // Byte 42 is used both as the relinquish default and as the number of fallback state
            // texts.
            var stateTextCount = Data[42];
            configuration.Add(new XElement("RelinquishDefault", stateTextCount));

            // With alarms the enumeration index sits 19 bytes past the event block; without alarms
            // it is read at the event block start itself.
            var eventEnumerationIndex = this.Emulator.DoesDeviceSupportRequirements("alarms") ? BinaryConverter.ToUInt16(Data, this.EventNotificationStartPosition + 19, Endianness.BigEndian) : BinaryConverter.ToUInt16(Data, this.EventNotificationStartPosition, Endianness.BigEndian);
            configuration.Add(new XElement("StateText", this.BuildStateTextList(stateTextCount, eventEnumerationIndex)));

            var emulatorCommandablesCount = this.Emulator.DeviceTemplate.GetComponentMaximumQuantity("BacnetMultiStateValueWithPriority");
            // Only the first N instances, N from the device template, are commandable; Index equal
            // to N still counts.
            var isCommandable = Index <= emulatorCommandablesCount;
            configuration.Add(new XElement("Commandable", isCommandable.ToString()));
        }
    }

    /// <summary>
    /// Represents a converter for BacnetBinaryValue based on osi85 resources part 4.35 and higher
    /// </summary>
    [MemoryMapEntry("BacnetBinaryValue")]
    public class BacnetBinaryValueResourceConverter : BacnetObjectResourceConverter, ISupportStateText
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "BinaryValue";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("binaryvalues", $"bv{this.Index}.xml");

        /// <inheritdoc/>
        protected override SignalCategoryEnum Category => SignalCategoryEnum.Binary;

        /// <inheritdoc/>
        protected override int EventNotificationStartPosition => 43;

        /// <inheritdoc/>
        public StateTextHelper StateTextHelper { get; set; }

        /// <inheritdoc/>
        protected override ObjectType BacnetObjectType => ObjectType.BinaryValue;

        /// <summary>
        /// Instantiates a new instance of the <see cref="BacnetBinaryValueResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">THe resource index</param>
        public BacnetBinaryValueResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);

            var stateText = GetInactiveActiveText();
            configuration.Add(new XElement("InactiveText", stateText.Item1));
            configuration.Add(new XElement("ActiveText", stateText.Item2));

            // Zero means Inactive; any other byte means Active.
            bool isInactiveDefault = Data[42] == 0;
            configuration.Add(new XElement("RelinquishDefault", isInactiveDefault ? BinaryPV.Inactive : BinaryPV.Active));

            var emulatorCommandablesCount = this.Emulator.DeviceTemplate.GetComponentMaximumQuantity("BacnetBinaryValueWithPriority");
            var isCommandable = Index <= emulatorCommandablesCount;
            configuration.Add(new XElement("Commandable", isCommandable.ToString()));
        }
    }

    /// <summary>
    /// Represents a converter for BacnetAnalogValue based on osi85 resources part 4.35 and higher
    /// </summary>
    [MemoryMapEntry("BacnetAnalogValue")]
    public class BacnetAnalogValueResourceConverter : BacnetObjectResourceConverter
    {
        /// <inheritdoc/>
        protected override string ResourceTypeName => "AnalogValue";

        /// <inheritdoc/>
        protected override string ResourceFilePath => Path.Combine("analogvalues", $"av{this.Index}.xml");

        /// <inheritdoc/>
        protected override SignalCategoryEnum Category => SignalCategoryEnum.Analog;

        /// <inheritdoc/>
        protected override int EventNotificationStartPosition => 46;

        /// <inheritdoc/>
        protected override ObjectType BacnetObjectType => ObjectType.AnalogValue;

        /// <summary>
        /// Instantiates a new instance of the <see cref="BacnetAnalogValueResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public BacnetAnalogValueResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        protected override void SetupConfig(XElement configuration)
        {
            base.SetupConfig(configuration);

            // Byte 32 is the engineering unit; an unknown unit produces an empty Units element.
            configuration.Add(new XElement("Units", Braretix.Network.Data.Units.UnitsManager.GetUnit((Braretix.Network.Data.Units.EngineeringUnits)Data[32])?.Name));
            configuration.Add(new XElement("RelinquishDefault", BinaryConverter.ToSingle(Data, 42, Endianness.BigEndian)));

            var emulatorCommandablesCount = this.Emulator.DeviceTemplate.GetComponentMaximumQuantity("BacnetAnalogValueWithPriority");
            var isCommandable = Index <= emulatorCommandablesCount;
            configuration.Add(new XElement("Commandable", isCommandable.ToString()));
        }
    }

    /// <summary>
    /// Represents a converter for BACnet program resources
    /// </summary>
    [MemoryMapEntry("CompiledCode")]
    public class ProgramResourceConverter : ResourceConverter
    {
        /// <summary>
        /// Creates a new instance of the <see cref="ProgramResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">THe data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public ProgramResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        public override void WriteResource()
        {
            // Program code is written unchanged as binary, without an XML wrapper.
            FileService.WriteFile(Path.Combine("bacnet", "configuration", $"programs", $"program{Index}.bin"), Data);
        }
    }

    /// <summary>
    /// Represents an abstract resource configuration converter
    /// </summary>
    public abstract class ResourceConfigurationConverter : ResourceConverter
    {
        /// <summary>
        /// Gets the resource type name for the configuration of this converter
        /// </summary>
        protected abstract string ResourceTypeName { get; }

        /// <summary>
        /// Gets the resource file path for the configuration of this converter
        /// </summary>
        protected abstract string ResourceFilePath { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ResourceConfigurationConverter"/> class
        /// </summary>
        /// <param name="emulator">The <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index</param>
        public ResourceConfigurationConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index) : base(emulator, fileService, data, index)
        {
        }

        /// <inheritdoc/>
        public override void WriteResource()
        {
            var filePath = Path.Combine("bacnet", "configuration", this.ResourceFilePath);
            // A derived class can cancel the write, for example for a hidden resource.
            if (!OnWritingConfiguration(filePath))
                return;

            var configuration = new XElement("Configuration", new XElement("ResourceType", this.ResourceTypeName), new XElement("ResourceNumber", this.Index));
            var document = new XDocument(new XElement(this.ResourceTypeName, configuration));

            // SetupConfig fills the Configuration element after it is already attached to the
            // document, so its additions are saved with it.
            SetupConfig(configuration);
            using (var memoryStream = new MemoryStream())
            {
                document.Save(memoryStream);
                // Resetting the position has no effect on ToArray, which always returns the whole
                // buffer.
                memoryStream.Position = 0;

                FileService.WriteFile(filePath, memoryStream.ToArray());
            }
        }

        /// <summary>
        /// Allows derived classes to execute additional processing based on the value of the resource configuration
        /// </summary>
        /// <param name="filePath">The file pat of the resource configuration</param>
        /// <returns></returns>
        protected virtual bool OnWritingConfiguration(string filePath)
        {
            return true;
        }

        protected virtual void SetupConfig(XElement configuration)
        {

        }

        /// <summary>
        /// Gets the string content of the byte array without trailing null values to be written to a resource configuration document
        /// </summary>
        /// <param name="data">The raw resource memory map</param>
        /// <param name="index">The resource data index to retrieve</param>
        /// <param name="count">The char count limit</param>
        /// <returns>The string content of the byte array without trailing null values</returns>
        public static string GetCleanText(byte[] data, int index, int count)
        {
            // Every NUL is removed, including ones between characters, not just trailing padding.
            return Encoding.UTF8.GetString(data, index, count).Replace("\0", "");
        }
    }

    /// <summary>
    /// Represents an abstract <see cref="ResourceConverter"/>
    /// </summary>
    public abstract class ResourceConverter
    {
        /// <summary>
        /// Gets the IFileSystemService instance of the coverter
        /// </summary>
        protected IFileSystemService FileService { get; private set; }

        /// <summary>
        /// Gets the byte array containing the memory map for the resource model
        /// </summary>
        public byte[] Data { get; private set; }

        /// <summary>
        /// Gets the resource index for the converted write operation
        /// </summary>
        public int Index { get; private set; }

        /// <summary>
        /// Consulted for device capabilities and template quantities during conversion.
        /// </summary>
        public DeviceEmulator Emulator { get; private set; }

        /// <summary>
        /// Instantiates a new instance of the <see cref="ResourceConverter"/> class
        /// </summary>
        /// <param name="emulator">THe <see cref="DeviceEmulator"/> instance</param>
        /// <param name="fileService">The <see cref="IFileSystemService"/> instance</param>
        /// <param name="data">The data to be converted for the resource</param>
        /// <param name="index">The resource index for the converted data</param>
        public ResourceConverter(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
        {
            Emulator = emulator;
            this.FileService = fileService;
            this.Data = data;
            this.Index = index;
        }

        /// <summary>
        /// Converts the raw resource and writes the content to the file system
        /// </summary>
        public abstract void WriteResource();
    }
}
