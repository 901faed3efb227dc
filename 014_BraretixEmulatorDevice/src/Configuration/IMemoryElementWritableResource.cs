/*
 * Internal contract that writes a float value to an integer memory-element type.
 */
namespace Braretix.Emulator.Device.Configuration
{
    interface IMemoryElementWritableResource
    {
        void WriteMemoryElementValue(int memoryElementType, float value);
    }
}
