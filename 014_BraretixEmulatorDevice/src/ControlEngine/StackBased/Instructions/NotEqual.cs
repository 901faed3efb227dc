/*
 * Pushes 1 if the top two values differ and 0 if they are equal. A NaN operand yields NaN instead
 * of 1, although NaN never compares equal to anything.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(15)]
	public class NotEqual : Instruction
	{
		public NotEqual(StackBasedControlEngine engine, int address)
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
				this.Engine.PushValueToStack(value1 != value2 ? 1 : 0);
			}
		}
	}
}
