/*
 * Pushes the engine's reset flag for one persistent value slot, chosen by a parameter, onto the
 * stack, so later instructions can use it like any other stack value.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x44)]
    public class ReadResetPersistentValueFlag : Instruction
    {
        private Int32 m_PersistentValueIndex;

        public Int32 PersistentValueIndex => m_PersistentValueIndex;

        public ReadResetPersistentValueFlag(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_PersistentValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The flag goes through PushValueToStack, the same call used for numeric results, and
            // the stack grows by one.
            Engine.PushValueToStack(Engine.GetPersistentValueResetFlag(PersistentValueIndex));
        }
    }
}
