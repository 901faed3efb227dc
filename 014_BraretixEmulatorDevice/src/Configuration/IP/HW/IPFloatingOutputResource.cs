/*
 * Exposes a floating (open/close) output through the IP emulator's memory-element interface. The
 * two state elements are read from the separate output resources referenced by CloseOutput and
 * OpenOutput. The position element is read and written directly on this resource.
 */
namespace Braretix.Emulator.Device.Configuration.IP.HW
{
    using System;
    using ControlEngine.IP;
    using DeviceEmulators;
    using DeviceEmulators.IP;
    using ControlEngine.StackBased;
    using Configuration.Common.IO;
    using Configuration.Common.HW;

    [MemoryElementSupport(IPMemoryElement.HardwareOutputFloatingCloseState, 
        IPMemoryElement.HardwareOutputFloatingOpenState, 
        IPMemoryElement.HardwareOutputFloatingPosition)]
    [IPResourceCharacteristics("FloatingOutput")]
    [SupportedEmulator(typeof(IPDeviceEmulator))]
    public class IPFloatingOutputResource : BaseFloatingOutputResource, IMemoryElementReadableResource, IMemoryElementWritableResource
    {
        public IPFloatingOutputResource(ResourceManager manager)
            : base(manager) { }

        public Single ReadMemoryElementValue(Int32 memoryElementType)
        {
            switch ((IPMemoryElement)memoryElementType)
            {
                case IPMemoryElement.HardwareOutputFloatingCloseState:
                    // The stored output number minus one is the key passed to GetResource; for
                    // example, CloseOutput 3 looks up 2. A missing resource or a null effective
                    // value falls through to NaN.
                    Single? closeSingle = Manager.GetResource<BaseBacnetOutputResource>(CloseOutput.Value - 1)?.ActualEffectiveValue;

                    return closeSingle.GetValueOrDefault(Single.NaN);

                case IPMemoryElement.HardwareOutputFloatingOpenState:
                    Single? openSingle = Manager.GetResource<BaseBacnetOutputResource>(OpenOutput.Value - 1)?.ActualEffectiveValue;

                    return openSingle.GetValueOrDefault(Single.NaN);

                case IPMemoryElement.HardwareOutputFloatingPosition:
                    return Position.Value;
                default:
                    return Single.NaN;
            }
        }

        /// <summary>
        /// Only the position element is writable; writes to the two state elements or to any other
        /// code are ignored without a message.
        /// </summary>
        public void WriteMemoryElementValue(Int32 memoryElementType, Single value)
        {
            switch ((IPMemoryElement)memoryElementType)
            {
                case IPMemoryElement.HardwareOutputFloatingPosition:
                    Position.Value = value;
                    break;
            }
        }
    }
}
