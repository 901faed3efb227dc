/*
 * Compares the deeper of the top two values against the top one. It pushes 1 when the deeper value
 * is less or equal, 0 otherwise, and NaN if either is NaN.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(11)]
	public class LessOrEqual : Instruction
	{
		public LessOrEqual(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value1 = this.Engine.PopValueFromStack();
			var value2 = this.Engine.PopValueFromStack();

			if (float.IsNaN(value1) || float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(float.NaN);
			}
			else
			{
				// For example, pushing 3 then 3 gives 1, and pushing 4 then 3 gives 0.
				this.Engine.PushValueToStack(value2 <= value1 ? 1 : 0);
			}
		}
	}
}
