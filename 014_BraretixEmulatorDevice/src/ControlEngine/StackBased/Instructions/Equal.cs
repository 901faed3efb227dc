/*
 * Pops two values and pushes 1 if they are equal, or 0 otherwise.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(8)]
	public class Equal : Instruction
	{
		public Equal(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value1 = this.Engine.PopValueFromStack();
			var value2 = this.Engine.PopValueFromStack();

			// If either operand is NaN, the result is NaN rather than 0, so later instructions
			// receive NaN.
			if (float.IsNaN(value1) || float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(float.NaN);
			}
			else
			{
				this.Engine.PushValueToStack(value1 == value2 ? 1 : 0);
			}
		}
	}
}
