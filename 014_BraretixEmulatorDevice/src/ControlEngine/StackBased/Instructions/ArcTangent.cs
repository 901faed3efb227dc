/*
 * Replaces the top stack value with its arctangent in radians, computed in double precision and
 * narrowed back to float.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(63)]
	public class ArcTangent : Instruction
	{
		public ArcTangent(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack((float)System.Math.Atan(value));
		}
	}
}
