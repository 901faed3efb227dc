/*
 * Pops a value and pushes 1.0 when it is NaN and 0.0 otherwise, treating NaN as null.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    [InstructionCode(0x4A)]
    public class IsNull : Instruction
    {
        public IsNull(StackBasedControlEngine engine, int address) : base(engine, address) { }

        public override void Execute()
        {
            Engine.PushValueToStack(float.IsNaN(Engine.PopValueFromStack()) ? 1.0f : 0.0f);
        }
    }
}
