/*
 * Replaces the top stack value with the largest whole number not above it, stored back as float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System;

    [InstructionCode(0x50)]
    public class Floor : Instruction
    {
        public Floor(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            // For example, -2.5 becomes -3.
            Engine.PushValueToStack((float)Math.Floor((double)Engine.PopValueFromStack()));
        }
    }
}
