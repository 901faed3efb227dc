/*
 * Replaces the top stack value with its arc cosine in radians, computed as double and narrowed to
 * float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System;

    [InstructionCode(0x3E)]
    public class ArcCosine : Instruction
    {
        public ArcCosine(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            // Inputs outside -1 to 1 push NaN.
            Engine.PushValueToStack((float)Math.Acos((double)Engine.PopValueFromStack()));
        }
    }
}
