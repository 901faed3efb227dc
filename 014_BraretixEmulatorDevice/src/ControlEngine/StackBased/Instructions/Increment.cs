/*
 * Adds one in place to the stack slot chosen by an index operand; the stack depth does not change.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System.IO;

    [InstructionCode(0x47)]
    public class Increment : Instruction
    {
        private int m_ValueIndex;

        public int ValueIndex
        {
            get { return m_ValueIndex; }
        }

        public Increment(StackBasedControlEngine engine, int address) : base(engine, address) { }

        /// <summary>
        /// Execute reads ValueIndex, so this must run first; otherwise the index stays 0.
        /// </summary>
        public override void ReadParameters(Stream stream)
        {
            m_ValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The slot is read and rewritten; nothing is popped or pushed.
            Engine.SetValueOnStack(ValueIndex, Engine.GetValueFromStack(ValueIndex) + 1);
        }
    }
}
