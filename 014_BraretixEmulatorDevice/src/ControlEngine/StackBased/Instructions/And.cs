/*
 * Performs a logical AND on the top two stack values, treating any nonzero value as true and
 * pushing 1 or 0.
 */
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(1)]
	public class And : Instruction
	{
		public And(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value1 = this.Engine.PopValueFromStack();
			var value2 = this.Engine.PopValueFromStack();

			// When both operands are NaN the result is NaN, while a single NaN operand forces the
			// result to 0.
			if (float.IsNaN(value1) && float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(float.NaN);
				return;
			}

			// Convert.ToBoolean reads NaN as true because it is nonzero, which is why NaN is
			// tested apart from this conversion.
			bool boolValue1 = Convert.ToBoolean(value1);
			bool boolValue2 = Convert.ToBoolean(value2);

			if (float.IsNaN(value1) || float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(0.0f);
			}
			else
			{
				this.Engine.PushValueToStack(boolValue1 && boolValue2 ? 1.0f : 0.0f);
			}
		}
	}
}
