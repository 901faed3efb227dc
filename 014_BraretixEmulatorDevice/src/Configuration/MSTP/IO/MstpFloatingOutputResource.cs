/*
 * Exposes a floating output, driven by an open and a close output, through the MSTP memory element
 * interface. The open and close states are read from the output resources that its OpenOutput and
 * CloseOutput numbers refer to. The position is held on this resource and is the one element that
 * can be written.
 */
using Braretix.Emulator.Device.Configuration.Common.HW;
using Braretix.Emulator.Device.ControlEngine.MSTP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device;

namespace Braretix.Emulator.Device.Configuration.MSTP.IO
{
    [MemoryElementSupport(BacnetMstpMemoryElement.HardwareOutputFloatingCloseState,
        BacnetMstpMemoryElement.HardwareOutputFloatingOpenState,
        BacnetMstpMemoryElement.HardwareOutputFloatingPosition)]
    [MstpResourceCharacteristics("FloatingOutput")]
    [SupportedEmulator(typeof(BacnetMSTPDeviceEmulator))]
    public class MstpFloatingOutputResource : BaseFloatingOutputResource,
        IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        public MstpFloatingOutputResource(ResourceManager manager) : base(manager)
        {
        }

        #region IMemoryElementReadableResource Members

        public float ReadMemoryElementValue( int memoryElementType )
        {
            switch ((BacnetMstpMemoryElement)memoryElementType)
            {
                case BacnetMstpMemoryElement.HardwareOutputFloatingCloseState:
                    // CloseOutput holds a one-based number, so 1 becomes index 0 for the lookup.
                    // If no output resource exists at that index, the read yields NaN.
                    return Manager.GetResource<BaseBacnetOutputResource>(CloseOutput.Value - 1)?.ActualEffectiveValue ?? float.NaN;
                case BacnetMstpMemoryElement.HardwareOutputFloatingOpenState:
                    return Manager.GetResource<BaseBacnetOutputResource>(OpenOutput.Value - 1)?.ActualEffectiveValue ?? float.NaN;
                case BacnetMstpMemoryElement.HardwareOutputFloatingPosition:
                    return Position.Value;
                default:
                    return float.NaN;
            }
        }

        #endregion

        #region IMemoryElementWritableResource Members

        public void WriteMemoryElementValue( int memoryElementType, float value )
        {
            // Writes to any other element are dropped silently instead of raising an exception.
            if(memoryElementType == (int)BacnetMstpMemoryElement.HardwareOutputFloatingPosition )
            {
                Position.Value = value;
            }
        }

        #endregion
    }
}
