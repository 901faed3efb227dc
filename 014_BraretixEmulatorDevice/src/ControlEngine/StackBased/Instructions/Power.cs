/*
 * Pops the exponent from the top and the base beneath it, so pushing 2 then 3 yields 8. The power
 * is computed in double with Math.Pow.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(55)]
	public class Power : Instruction
	{
		public Power(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var exponent = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack((float)System.Math.Pow((double)value, (double)exponent));
		}
	}
}
