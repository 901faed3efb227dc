/*
 * Maps light and sunblind input memory elements onto the hardware-input elements of the base input
 * resource, and seeds the object with the sunblind Up state on every configuration update. Module
 * and input numbers are read from the configuration document. Reads and writes of the sunblind
 * elements are redirected to their hardware counterparts, except the flag, which is readable but
 * not writable here.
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
    [MemoryElementSupport(BacnetMstpMemoryElement.LightSunblindInput, BacnetMstpMemoryElement.LightSunblindInputEventState, 
        BacnetMstpMemoryElement.LightSunblindInputFlag, BacnetMstpMemoryElement.LightSunblindInputReliability,
        BacnetMstpMemoryElement.LightSunblindInputUpdateReceived)]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("LightSunblindInput")]
    public class MstpLightSunblindInputResource : BaseBacnetInputResource
    {
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.LightSunblindInput;

        /// <summary>
        /// Address(m_ModuleNumber) property.
        /// Represents the module number of the LightSunblindInput resource.
        /// </summary>
        public int ModuleNumber { get; private set; }

        /// <summary>
        /// Input(m_InputNumber) property.
        /// Represents the input number of the LightSunblindInput resource.
        /// </summary>
        public int InputNumber { get; private set; }

        public MstpLightSunblindInputResource(ResourceManager manager) : base(manager)
        {
        }

        /// <summary>
        /// The base update runs first, so the sunblind defaults set after it replace any present
        /// value, reliability and default it may have set.
        /// </summary>
        protected override void UpdateConfiguration( XDocument document )
        {
            base.UpdateConfiguration(document);

            XElement configurationElement = document.Root.Element("Configuration");
            if(configurationElement != null)
            {
                // Address and Input fill ModuleNumber and InputNumber. A missing child yields a
                // null string, which Convert.ToInt16 turns into 0, while non-numeric text throws.
                // Without a Configuration element, both keep their previous values.
                ModuleNumber = Convert.ToInt16( configurationElement.Element("Address")?.Value);
                InputNumber = Convert.ToInt16( configurationElement.Element("Input")?.Value);
            }

            // Default starts as an int and is replaced with the type each object expects. For
            // object types other than the three below, it stays an int.
            Default.Value = (int)SunblindState.Up;

            // Each branch writes the Up state as the present value and default in the object's own
            // value type (float, BinaryPV or unsigned int), and sets reliability to the
            // weak-parameter code.
            if(StandardObject is AnalogInput)
            {
                AsAnalogInput.PresentValue = Convert.ToSingle((int)SunblindState.Up);
                AsAnalogInput.Reliability = (Reliability)BacnetReliability.Weakparameter;
                Default.Value = Convert.ToSingle((int)SunblindState.Up);
            }
            else if(StandardObject is BinaryInput)
            {
                AsBinaryInput.Reliability = (Reliability)BacnetReliability.Weakparameter;
                AsBinaryInput.PresentValue = (BinaryPV)SunblindState.Up;
                Default.Value = (BinaryPV)SunblindState.Up;
            }
            else if(StandardObject is MultiStateInput)
            {
                AsMultiStateInput.Reliability = (Reliability)BacnetReliability.Weakparameter;
                AsMultiStateInput.PresentValue = Convert.ToUInt32((int)SunblindState.Up);
                Default.Value = Convert.ToUInt32((int)SunblindState.Up);
            }
        }

        /// <summary>
        /// Each sunblind element is read through its hardware-input equivalent. Anything else,
        /// including the base hardware ids, returns NaN.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            switch((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.LightSunblindInput:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInput);
                case BacnetMstpMemoryElement.LightSunblindInputEventState:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputEventState);
                case BacnetMstpMemoryElement.LightSunblindInputFlag:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputFlag);
                case BacnetMstpMemoryElement.LightSunblindInputReliability:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputReliability);
                case BacnetMstpMemoryElement.LightSunblindInputUpdateReceived:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputUpdateReceived);
                default:
                    return float.NaN;
            }
        }

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            switch((BacnetMstpMemoryElement)memoryElementType)
            {
                // A sunblind value write lands on the base HardwareInput element, which is the
                // element read back for LightSunblindInput.
                case BacnetMstpMemoryElement.LightSunblindInput:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInput, value);
                    break;
                case BacnetMstpMemoryElement.LightSunblindInputReliability:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputReliability, value);
                    break;
                case BacnetMstpMemoryElement.LightSunblindInputEventState:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputEventState, value);
                    break;
                case BacnetMstpMemoryElement.LightSunblindInputUpdateReceived:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareInputUpdateReceived, value);
                    break;
                // Also accepts the base HardwareInputUpdateReceived id directly and sets
                // UpdateReceived from the value, so 1.0 gives true and 0.0 gives false.
                case BacnetMstpMemoryElement.HardwareInputUpdateReceived:
                    UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                // LightSunblindInputFlag and every unmapped id throw.
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }
    }
}
