/*
 * Rounds the second stack value to the number of decimal places on the top. Midpoints round away
 * from zero, so 1.25 to 1 place gives 1.3.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(82)]
	public class Round : Instruction
	{
		public Round(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var places = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();

			// A NaN value, a NaN place count, or a negative place count yields NaN.
			if (float.IsNaN(value) || float.IsNaN(places) || places < 0)
			{
				this.Engine.PushValueToStack(float.NaN);
			}
			else if (places > 8)
			{
				// Counts above 8 are clamped to 8 decimal places.
				this.Engine.PushValueToStack((float)System.Math.Round(value, 8, System.MidpointRounding.AwayFromZero));
			}
			else
			{
				// The place count is itself rounded away from zero first, so 0.5 places becomes 1.
				this.Engine.PushValueToStack((float)System.Math.Round(value, (int)System.Math.Round(places, System.MidpointRounding.AwayFromZero), System.MidpointRounding.AwayFromZero));
			}
		}
	}
}
