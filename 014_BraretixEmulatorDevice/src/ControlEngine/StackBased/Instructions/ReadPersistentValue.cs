/*
 * Pushes a value from the engine's persistent value store onto the stack, the slot chosen by a
 * parameter; WritePersistentValue stores into the same indexed slots.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x42)]
    public class ReadPersistentValue : Instruction
    {
        private Int32 m_PersistentValueIndex;

        public Int32 PersistentValueIndex => m_PersistentValueIndex;

        public ReadPersistentValue(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            // The slot index is read with the stack-pointer parameter reader, the same one used
            // for stack positions.
            m_PersistentValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            Engine.PushValueToStack(Engine.ReadPersistentValue(PersistentValueIndex));
        }
    }
}
