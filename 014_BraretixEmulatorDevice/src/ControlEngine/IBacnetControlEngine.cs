/*
 * Control engine contract: a default priority index and prioritized float writes to memory
 * elements.
 */
namespace Braretix.Emulator.Device.ControlEngine
{
    public interface IBacnetControlEngine
    {
        int DefaultPriorityArrayWriteIndex { get; }

        void WriteMemoryElementValue(int memoryElementType, int index, float value, int priority);
    }
}
