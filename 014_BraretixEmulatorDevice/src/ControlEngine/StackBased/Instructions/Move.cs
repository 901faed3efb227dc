/*
 * Takes a value out of one stack position and reinserts it at another, both positions read as
 * parameters.
 */
using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x35)]
    public class Move : Instruction
    {

        private Int32 m_ValueIndex;
        private Int32 m_DestinationIndex;

        public Int32 ValueIndex => m_ValueIndex;

        public Int32 DestinationIndex => m_DestinationIndex;

        public Move(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            // The source position is read before the destination position.
            m_ValueIndex = Engine.ReadStackPointerParameterFromStream(stream);
            m_DestinationIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // The pop happens before the push, so the destination index is applied to the stack
            // after the moved value has been taken out.
            var value = Engine.PopValueFromStack(ValueIndex);

            Engine.PushValueToStack(DestinationIndex, value);
        }
    }

}
