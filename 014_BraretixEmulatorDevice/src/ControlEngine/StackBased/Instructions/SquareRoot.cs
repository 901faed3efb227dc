/*
 * Replaces the top stack value with its square root, computed in double precision and narrowed to
 * Single; 9 gives 3 and a negative input gives NaN.
 */
using Braretix.Emulator.Device.ControlEngine.StackBased;
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x18)]
    public class SquareRoot : Instruction
    {

        public SquareRoot(StackBasedControlEngine engine, Int32 address) : base(engine, address)
        {
        }

        public override void Execute()
        {
            Engine.PushValueToStack((Single)Math.Sqrt(Engine.PopValueFromStack()));
        }

    }
}
