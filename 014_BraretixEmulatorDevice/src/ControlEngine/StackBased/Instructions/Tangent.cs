/*
 * Replaces the top stack value with its tangent in radians, computed in double. Near odd multiples
 * of pi/2 the result grows very large.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(60)]
	public class Tangent : Instruction
	{
		public Tangent(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack((float)System.Math.Tan((double)value));
		}
	}
}
