/*
 * Exposes one memory element's type code, index and readable, writable float value.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased
{
    public interface IMemoryElementValue
    {
        int MemoryElementType { get; }
        int Index { get; }
        float Value { get; set; }
    }
}
