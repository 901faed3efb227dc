/*
 * Removes one value from the stack at a position taken from the instruction's parameter; nothing
 * is pushed back, so the stack shrinks by one.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x06)]
    public class Drop : Instruction
    {
        private Int32 m_ValueIndex;

        public Int32 ValueIndex => m_ValueIndex;

        public Drop(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            // The position is read with the same stack-pointer parameter reader that the other
            // stack-addressing instructions use.
            m_ValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            Engine.PopValueFromStack(ValueIndex);
        }
    }
}
