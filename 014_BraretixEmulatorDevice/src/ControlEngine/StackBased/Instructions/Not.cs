/*
 * Performs a logical NOT on the top stack value: 0 becomes 1, and any other number becomes 0.
 */
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(70)]
	public class Not : Instruction
	{
		public Not(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();

			// NaN is pushed back as NaN here, because Convert.ToBoolean would otherwise read it as
			// true and yield 0.
			if (float.IsNaN(value))
			{
				this.Engine.PushValueToStack(float.NaN);
				return;
			}

			bool boolValue = Convert.ToBoolean(value);

			this.Engine.PushValueToStack(boolValue == false ? 1.0f : 0.0f);
		}
	}
}
