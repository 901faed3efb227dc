/*
 * Pops temperature from the top and humidity beneath it, the reverse of DewPoint and HeatIndex. It
 * passes humidity first to Psychrometric.WetBulbTemperature.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(36)]
	public class WetBulb : Instruction
	{
		public WetBulb(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var temperature = this.Engine.PopValueFromStack();
			var humidity = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.WetBulbTemperature(humidity, temperature));
		}
	}
}
