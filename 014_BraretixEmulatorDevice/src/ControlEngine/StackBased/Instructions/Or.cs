/*
 * Performs a logical OR on the top two stack values, treating any nonzero value as true and
 * pushing 1 or 0. NaN operands are handled separately.
 */
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(16)]
	public class Or : Instruction
	{
		public Or(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value1 = this.Engine.PopValueFromStack();
			var value2 = this.Engine.PopValueFromStack();

			// When both operands are NaN the result is NaN.
			if (float.IsNaN(value1) && float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(float.NaN);
				return;
			}

			bool boolValue1 = Convert.ToBoolean(value1);
			bool boolValue2 = Convert.ToBoolean(value2);

			// A single NaN operand is ignored, and the result is the truth of the other operand
			// alone. For example, NaN with 0 gives 0, and NaN with 2 gives 1.
			if (float.IsNaN(value1))
			{
				this.Engine.PushValueToStack(boolValue2 ? 1.0f : 0.0f);
			}
			else if (float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(boolValue1 ? 1.0f : 0.0f);
			}
			else
			{
				this.Engine.PushValueToStack(boolValue1 || boolValue2 ? 1.0f : 0.0f);
			}
		}
	}
}
