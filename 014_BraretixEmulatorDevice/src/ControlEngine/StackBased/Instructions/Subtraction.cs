/*
 * Pops the value to subtract, then the value it is taken from, and pushes the difference, so
 * pushing 10 then 4 leaves 6.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x19)]
    public class Subtraction : Instruction
    {

        public Subtraction(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            // Pop order matters: the top value is the one subtracted.
            var minusValue = Engine.PopValueFromStack();
            var rightValue = Engine.PopValueFromStack();

            Engine.PushValueToStack(rightValue - minusValue);
        }

    }
}
