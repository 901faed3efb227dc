/*
 * Copies a stack entry chosen by a parameter onto the top of the stack, passing true as the engine
 * flag that PopReverse also passes, so both address slots the same way.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x17)]
    public class PushReverse : Instruction
    {
        private Int32 m_ReverseStackIndex;

        public Int32 ReverseStackIndex => m_ReverseStackIndex;

        public PushReverse(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_ReverseStackIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The source slot is only read, not removed, so the stack grows by one.
            Engine.PushValueToStack(Engine.GetValueFromStack(ReverseStackIndex, true));
        }
    }
}
