/*
 * Pops an instance, a priority and a value, then writes the value to the operand's device type at
 * that priority, but only on engines implementing IBacnetControlEngine.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System.IO;

    [InstructionCode(0x40)]
    public class PopDeviceWithPriority : Instruction
    {
        private int m_DeviceType;

        public int DeviceType
        {
            get { return m_DeviceType; }
        }

        public PopDeviceWithPriority(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void ReadParameters(Stream stream)
        {
            m_DeviceType = Engine.ReadMemoryDeviceTypeParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The pops run in reverse push order: instance is on top, then priority, with the
            // value below.
            var instance = Engine.PopValueFromStack();
            var priority = Engine.PopValueFromStack();
            var value = Engine.PopValueFromStack();

            // Other engines still consume all three values, so the stack stays balanced while
            // nothing is written.
            if (Engine is IBacnetControlEngine == false)
                return;

            (Engine as IBacnetControlEngine)
                .WriteMemoryElementValue(DeviceType, (int)instance, value, (int)priority);
        }
    }
}
