/*
 * Duplicates an existing stack entry: reads the value at the parameter position without removing
 * it and pushes a copy on top, growing the stack by one.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x14)]
    public class Push : Instruction
    {
        private Int32 m_ValueIndex;

        public Int32 ValueIndex => m_ValueIndex;

        public Push(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_ValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The read happens before the push, so the index refers to the stack as it was before
            // this instruction.
            Engine.PushValueToStack(Engine.GetValueFromStack(ValueIndex));
        }
    }
}
