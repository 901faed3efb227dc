/*
 * Replaces the top stack value with its absolute value. A NaN input stays NaN, because Math.Abs
 * returns NaN for it.
 */
using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(38)]
	public class Absolute : Instruction
	{
		public Absolute(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack(Math.Abs(value));
		}
	}
}
