/*
 * Replaces the top stack value with its natural logarithm, computed as double and narrowed to
 * float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System;

    [InstructionCode(0x38)]
    public class NaturalLog : Instruction
    {
        public NaturalLog(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            // Zero gives negative infinity, and negatives give NaN.
            Engine.PushValueToStack((float)Math.Log((double)Engine.PopValueFromStack()));
        }
    }
}
