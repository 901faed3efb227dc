/*
 * Swaps two stack entries in place, both chosen by positions read as parameters, without changing
 * the stack depth.
 */
using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x1A)]
    public class Exchange : Instruction
    {

        private Int32 m_FirstIndex;
        private Int32 m_SecondIndex;

        public Int32 FirstIndex => m_FirstIndex;
        public Int32 SecondIndex => m_SecondIndex;

        public Exchange(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void ReadParameters(Stream stream)
        {
            // The first position is read before the second, so the parameters must appear in this
            // order in the instruction stream.
            m_FirstIndex = Engine.ReadStackPointerParameterFromStream(stream);
            m_SecondIndex = Engine.ReadStackPointerParameterFromStream(stream);
        }

        public override void Execute()
        {
            // Both values are read before either write, so the second write does not see an
            // already overwritten slot; equal indices leave the stack unchanged.
            var firstExchangeValue = Engine.GetValueFromStack(FirstIndex);
            var secondExchangeValue = Engine.GetValueFromStack(SecondIndex);


            Engine.SetValueOnStack(FirstIndex, secondExchangeValue);
            Engine.SetValueOnStack(SecondIndex, firstExchangeValue);
        }

    }
}
