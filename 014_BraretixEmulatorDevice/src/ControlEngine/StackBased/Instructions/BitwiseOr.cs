/*
 * Pops two values and pushes their bitwise OR, computed as unsigned integers after truncation; for
 * example, 5 OR 2 gives 7.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(50)]
	public class BitwiseOr : Instruction
	{
		public BitwiseOr(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var otherValue = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();

			// A negative operand is dropped: if only one is negative, the other passes through
			// unchanged, and if both are negative the result is 0.
			if (otherValue < 0.0f && value < 0.0f)
			{
				this.Engine.PushValueToStack(0.0f);
			}
			else if (otherValue < 0.0f)
			{
				this.Engine.PushValueToStack(value);
			}
			else if (value < 0.0f)
			{
				this.Engine.PushValueToStack(otherValue);
			}
			else
			{
				this.Engine.PushValueToStack((uint)otherValue | (uint)value);
			}
		}
	}
}
