/*
 * Pops the top two stack values and pushes their product, shrinking the stack by one; operand
 * order does not matter for multiplication.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x0D)]
    public class Multiplication : Instruction
    {

        public Multiplication(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            Engine.PushValueToStack(Engine.PopValueFromStack() * Engine.PopValueFromStack());
        }

    }
}
