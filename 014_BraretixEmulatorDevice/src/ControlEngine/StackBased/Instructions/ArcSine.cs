/*
 * Replaces the top stack value with its arcsine in radians, computed in double. Inputs outside -1
 * to 1 give NaN.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(61)]
	public class ArcSine : Instruction
	{
		public ArcSine(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack((float)System.Math.Asin(value));
		}
	}
}
