/*
 * Replaces the top stack value with the smallest whole number not below it, stored back as float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    using System;

    [InstructionCode(0x51)]
    public class Ceiling : Instruction
    {
        public Ceiling(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            // For example, -2.5 becomes -2.
            Engine.PushValueToStack((float)Math.Ceiling((double)Engine.PopValueFromStack()));
        }
    }
}
