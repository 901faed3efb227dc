/*
 * Discards a number of values from the stack, the count coming from the instruction's parameter;
 * nothing is pushed back.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x07)]
    public class DropCount : Instruction
    {
        private Int32 m_Count;

        public Int32 Count => m_Count;

        public DropCount(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_Count = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // Runs Count times, so a count of 3 removes the three most recently pushed values, and
            // a count of zero or below removes nothing.
            for (Int32 i = 0; i <= Count - 1; ++i)
            {
                Engine.PopValueFromStack();
            }
        }

    }
}
