/*
 * Pops the top stack value and stores it into a persistent value slot chosen by a parameter, where
 * ReadPersistentValue can later push it back; the stack shrinks by one.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x43)]
    public class WritePersistentValue : Instruction
    {
        private Int32 m_PersistentValueIndex;

        public Int32 PersistentValueIndex => m_PersistentValueIndex;

        public WritePersistentValue(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_PersistentValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The value is removed from the stack rather than copied, so a program that still
            // needs it must Push a copy first.
            Engine.WritePersistentValue(PersistentValueIndex, Engine.PopValueFromStack());
        }
    }
}
