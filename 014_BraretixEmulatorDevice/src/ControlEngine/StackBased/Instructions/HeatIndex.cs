/*
 * Pops humidity from the top and temperature from below it, then pushes the heat index from
 * Psychrometric.HeatIndex. No NaN check is made here.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(37)]
	public class HeatIndex : Instruction
	{
		public HeatIndex(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var humidity = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.HeatIndex(temperature, humidity));
		}
	}
}
