/*
 * Internal contract that reads a float value for an integer memory-element type.
 */
namespace Braretix.Emulator.Device.Configuration
{
    interface IMemoryElementReadableResource
    {
        float ReadMemoryElementValue(int memoryElementType);
    }
}
