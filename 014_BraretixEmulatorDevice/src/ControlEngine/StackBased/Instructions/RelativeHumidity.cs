/*
 * Pops humidity ratio from the top, then temperature, then air pressure from the deepest slot. It
 * pushes the relative humidity, passing the humidity ratio as the first argument.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(30)]
	public class RelativeHumidity : Instruction
	{
		public RelativeHumidity(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var humidity_ratio = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();
			var air_pressure = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.RelativeHumidity(humidity_ratio, temperature, air_pressure));
		}
	}
}
