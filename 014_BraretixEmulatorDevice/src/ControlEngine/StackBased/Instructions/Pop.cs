using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Pops the value on top of the stack and stores it at the stack position given as parameter,
    /// counted from the top once the value is popped.
    /// </summary>
    [InstructionCode(17)]
    public class Pop : Instruction
    {
        private Int32 m_StackIndex;

        public Int32 StackIndex => m_StackIndex;

        public Pop(StackBasedControlEngine engine, int address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            m_StackIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            Engine.SetValueOnStack(StackIndex, Engine.PopValueFromStack());
        }
    }
}
