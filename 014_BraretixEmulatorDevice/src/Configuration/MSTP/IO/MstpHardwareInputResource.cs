/*
 * Extends the base hardware input with a ReverseAction setting that inverts the value read back
 * from binary inputs. The setting is registered as a property at initialisation and loaded from
 * the configuration document on each update. All other memory elements and object types go
 * straight through to the base.
 */
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Shared.Properties;
using System;
using System.Xml.Linq;
using Braretix.Emulator.Device;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    [MemoryElementSupport(BacnetMstpMemoryElement.HardwareInput,
        BacnetMstpMemoryElement.HardwareInputFlag,
        BacnetMstpMemoryElement.HardwareInputEventState, 
        BacnetMstpMemoryElement.HardwareInputReliability,
        BacnetMstpMemoryElement.HardwareInputUpdateReceived, 
        BacnetMstpMemoryElement.HardwareInputAlarmValue,
        BacnetMstpMemoryElement.HardwareInputForceCov)]
    [MstpResourceCharacteristics("HardwareInput")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpHardwareInputResource : BaseBacnetInputResource
    {
        /// <summary>
        /// Action(m_Reverse) property.
        /// Represents the reverse action of the input.
        /// Only for binary inputs.
        /// </summary>
        public GenericProperty<bool> ReverseAction { get; private set; }

        public MstpHardwareInputResource(ResourceManager manager) : base( manager )
        {
        }

        protected override void InitializeProperties()
        {
            base.InitializeProperties();
            AddProperty(ReverseAction = new GenericProperty<bool>(this, "ReverseAction"));
        }

        protected override void UpdateConfiguration( XDocument document )
        {
            base.UpdateConfiguration(document);

            // A missing Configuration or ReverseAction element leaves a null string, which
            // Convert.ToBoolean turns into false, so reversing is off by default.
            ReverseAction.Value = Convert.ToBoolean(document.Root.Element("Configuration")?.Element("ReverseAction")?.Value);
        }

        public override float ReadMemoryElementValue( int memoryElementType )
        {
            // Inversion applies only to the HardwareInput element of an in-service binary input.
            // When the input is out of service, or for other object types, the base value is
            // returned unchanged.
            if (memoryElementType == (int)BacnetMstpMemoryElement.HardwareInput &&
                InService &&
                StandardObject is BinaryInput)
            {
                // The base value is coerced to a boolean. With ReverseAction set, a read of 1
                // becomes true, is negated, and returns 0.
                var value = Convert.ToBoolean(base.ReadMemoryElementValue(memoryElementType));
                return Convert.ToSingle(ReverseAction.Value ? !value : value);
            }

            return base.ReadMemoryElementValue(memoryElementType);
        }
    }
}
