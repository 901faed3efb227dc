/*
 * Replaces the top stack value with its base-10 logarithm, computed as double and narrowed to
 * float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System;

    [InstructionCode(0x39)]
    public class Log10 : Instruction
    {
        public Log10(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            // Zero gives negative infinity, and negatives give NaN.
            Engine.PushValueToStack((float)Math.Log10((double)Engine.PopValueFromStack()));
        }
    }
}
