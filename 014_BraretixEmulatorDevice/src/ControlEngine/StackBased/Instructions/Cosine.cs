/*
 * Replaces the top stack value with its cosine, taking the angle in radians and computing in
 * double before narrowing to float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(59)]
	public class Cosine : Instruction
	{
		public Cosine(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack((float)System.Math.Cos((double)value));
		}
	}
}
