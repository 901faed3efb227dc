/*
 * Pops the divisor, then the dividend, and pushes the remainder; as with C# % on floats the sign
 * follows the dividend, so -7 % 3 gives -1.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x30)]
    public class Modulus : Instruction
    {

        public Modulus(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            var divisorValue = Engine.PopValueFromStack();
            var dividendValue = Engine.PopValueFromStack();

            // A zero divisor gives NaN instead of throwing.
            Engine.PushValueToStack(dividendValue % divisorValue);
        }

    }
}
