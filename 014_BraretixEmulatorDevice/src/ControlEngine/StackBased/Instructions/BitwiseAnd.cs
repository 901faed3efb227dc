/*
 * Pops two values and pushes their bitwise AND, computed as unsigned integers after truncation;
 * for example, 6 AND 3 gives 2.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(49)]
	public class BitwiseAnd : Instruction
	{
		public BitwiseAnd(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var otherValue = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();

			// If either operand is negative, the result is 0.
			if (otherValue < 0.0f || value < 0.0f)
			{
				this.Engine.PushValueToStack(0.0f);
			}
			else
			{
				this.Engine.PushValueToStack((uint)otherValue & (uint)value);
			}
		}
	}
}
