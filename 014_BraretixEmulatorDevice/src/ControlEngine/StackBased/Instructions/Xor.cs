/*
 * Performs a logical exclusive OR on the top two stack values, treating nonzero as true and
 * pushing 1 when exactly one is true.
 */
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(27)]
	public class Xor : Instruction
	{
		public Xor(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value1 = this.Engine.PopValueFromStack();
			var value2 = this.Engine.PopValueFromStack();

			// When both operands are NaN the result is NaN. A single NaN operand gives 0, whatever
			// the other operand is.
			if (float.IsNaN(value1) && float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(float.NaN);
				return;
			}
			else if (float.IsNaN(value1) || float.IsNaN(value2))
			{
				this.Engine.PushValueToStack(0.0f);
				return;
			}

			// NaN was ruled out above, so these conversions now only separate zero from nonzero;
			// for example, 2 and 0 give 1.
			bool boolValue1 = Convert.ToBoolean(value1);
			bool boolValue2 = Convert.ToBoolean(value2);

			this.Engine.PushValueToStack(boolValue1 ^ boolValue2 ? 1.0f : 0.0f);
		}
	}
}
