/*
 * Pops the divisor, then the dividend, and pushes their quotient, so a stack holding 6 then 3 on
 * top ends with 2.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x05)]
    public class Division : Instruction
    {

        public Division(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            var divisorValue = Engine.PopValueFromStack();
            var dividendValue = Engine.PopValueFromStack();

            // Single division by zero does not throw; it yields infinity or NaN, which is then
            // pushed like any other value.
            Engine.PushValueToStack(dividendValue / divisorValue);
        }

    }
}
