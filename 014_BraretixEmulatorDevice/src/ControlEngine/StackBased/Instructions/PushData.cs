/*
 * Pushes a constant Single carried in the instruction's own parameter bytes, read once by
 * ReadParameters and pushed again on each Execute.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x16)]
    public class PushData : Instruction
    {
        private Single m_Value;

        public Single Value => m_Value;

        public PushData(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            // ReadParameters must run before Execute; otherwise Value is still its default of 0.
            m_Value = Engine.ReadSingleValueParameterFromStream(stream);
        }

        public override void Execute()
        {
            Engine.PushValueToStack(Value);
        }
    }
}
