/*
 * Shifts the second stack value left by the bit count taken from the top, after truncating both to
 * int.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(51)]
	public class BitShiftLeft : Instruction
	{
		public BitShiftLeft(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var numberOfPositions = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();

			// A NaN or negative value gives 0, while a NaN or negative shift count pushes the
			// value back unchanged.
			if (float.IsNaN(value) || value < 0.0f)
			{
				this.Engine.PushValueToStack(0.0f);
			}
			else if (float.IsNaN(numberOfPositions) || numberOfPositions < 0.0f)
			{
				this.Engine.PushValueToStack(value);
			}
			else
			{
				// For example, 3 shifted by 2 gives 12. C# uses only the low five bits of the
				// count, so a count of 33 shifts by 1.
				var result = (int)value << (int)numberOfPositions;
				this.Engine.PushValueToStack(result);
			}
		}
	}
}
