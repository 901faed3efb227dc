/*
 * Pops the top value and writes it into an existing stack slot chosen by a parameter, passing true
 * as the engine flag that PushReverse also passes when reading.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x13)]
    public class PopReverse : Instruction
    {
        private Int32 m_ReverseStackIndex;

        public Int32 ReverseStackIndex => m_ReverseStackIndex;

        public PopReverse(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_ReverseStackIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The pop runs before the write, so the index is applied to the stack after the top
            // value is gone.
            Engine.SetValueOnStack(ReverseStackIndex, Engine.PopValueFromStack(), true);
        }
    }
}
