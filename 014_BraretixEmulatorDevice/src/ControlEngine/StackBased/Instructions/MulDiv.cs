/*
 * Pops a divisor, a multiplier and a multiplicand and pushes multiplicand times multiplier divided
 * by divisor; pushing 4, 6, 3 in that order gives 24 / 3 = 8.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x36)]
    public class MulDiv : Instruction
    {

        public MulDiv(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            var divisorValue = Engine.PopValueFromStack();
            var multiplierValue = Engine.PopValueFromStack();
            var multiplicandValue = Engine.PopValueFromStack();

            // The product is formed first in Single precision, so a large product can reach
            // infinity before the division.
            Engine.PushValueToStack((multiplicandValue * multiplierValue) / divisorValue);
        }

    }
}
