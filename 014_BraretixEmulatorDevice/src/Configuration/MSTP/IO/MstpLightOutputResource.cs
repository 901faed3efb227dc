/*
 * Maps light output memory elements onto the hardware output elements of the base output resource.
 * A command write is not applied at once but latched, and a later ForceExecute write pushes the
 * latched value into the present value. Event state and reliability are forwarded to their
 * hardware equivalents, feedback and priority override writes are ignored, and runtime is read
 * from the hardware alarm value element.
 */
using Braretix.Emulator.Device;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using System;
using Braretix.Network.Data.Bacnet.Services;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Shared.Properties;
using Braretix.Emulator.Device.ControlEngine;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    [MemoryElementSupport(BacnetMstpMemoryElement.LightOutputCommand,
        BacnetMstpMemoryElement.LightOutputFlag, 
        BacnetMstpMemoryElement.LightOutputEventState,
        BacnetMstpMemoryElement.LightOutputReliability, 
        BacnetMstpMemoryElement.LightOutputDaliFlag,
        BacnetMstpMemoryElement.LightOutputDaliReliability, 
        BacnetMstpMemoryElement.LightOutputDimmingEnable, 
        BacnetMstpMemoryElement.LightOutputFeedback, 
        BacnetMstpMemoryElement.LightOutputForceExecute,
        BacnetMstpMemoryElement.LightOutputFunction, 
        BacnetMstpMemoryElement.LightOutputPriorityOverride,
        BacnetMstpMemoryElement.LightOutputRuntime
         )]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    [MstpResourceCharacteristics("LightOutput")]
    public class MstpLightOutputResource : BaseBacnetOutputResource
    {
        protected override int MemoryElementResourceValue => (int)BacnetMstpMemoryElement.LightOutputCommand;

        public MstpLightOutputResource(ResourceManager manager) : base(manager)
        {
        }

        /// <summary>
        /// Reads of the command, flag, event state, reliability and runtime elements are
        /// redirected. The other listed elements, such as the DALI, dimming, feedback and function
        /// ones, read as NaN.
        /// </summary>
        public override float ReadMemoryElementValue( int memoryElementType )
        {
            switch((BacnetMstpMemoryElement)memoryElementType )
            {
                case BacnetMstpMemoryElement.LightOutputCommand:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutput);
                case BacnetMstpMemoryElement.LightOutputFlag:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputFlag);
                case BacnetMstpMemoryElement.LightOutputEventState:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputEventState);
                case BacnetMstpMemoryElement.LightOutputReliability:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputReliability);
                case BacnetMstpMemoryElement.LightOutputRuntime:
                    return base.ReadMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputAlarmValue);
                default:
                    return float.NaN;
            }
        }

        /// <summary>
        /// Holds the latest command value between the command write and the force-execute. It stays
        /// null until a command arrives.
        /// </summary>
        private object m_LatchedValue = null;

        public override void WriteMemoryElementValue( int memoryElementType, float value )
        {
            switch((BacnetMstpMemoryElement)memoryElementType )
            {
                // Only stores the value; the output stays unchanged until LightOutputForceExecute
                // reaches OnWritingProperty.
                case BacnetMstpMemoryElement.LightOutputCommand:
                    m_LatchedValue = value;
                    break;
                case BacnetMstpMemoryElement.LightOutputEventState:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputEventState, value);
                    break;
                case BacnetMstpMemoryElement.LightOutputReliability:
                // Both reliability ids, including the erase-control-properties variant, are
                // written to the same hardware reliability element.
                case BacnetMstpMemoryElement.LightOutputReliabilityEraseCtrlProperties:
                    base.WriteMemoryElementValue((int)BacnetMstpMemoryElement.HardwareOutputReliability, value);
                    break;
                case BacnetMstpMemoryElement.LightOutputFeedback:
                case BacnetMstpMemoryElement.LightOutputPriorityOverride:
                    break;
                // Flag, DALI, dimming, function, runtime and force-execute ids have no case here
                // and throw.
                default:
                    throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
            }
        }

        public override bool OnWritingProperty(int memoryElementType, int index, object valueToSet, int priority)
        {
            // A force-execute write sends the latched command to the present value at index -1
            // with the caller's priority, then returns false instead of taking the base path. If
            // no command has been latched yet, null is written.
            if(memoryElementType == (int)BacnetMstpMemoryElement.LightOutputForceExecute)
            {
                WriteProperty(PropertyIdentifier.PresentValue, -1, priority, m_LatchedValue);

                return false;
            }

            // Every other element follows the base handling.
            return base.OnWritingProperty(memoryElementType, index, valueToSet, priority);
        }
    }
}
