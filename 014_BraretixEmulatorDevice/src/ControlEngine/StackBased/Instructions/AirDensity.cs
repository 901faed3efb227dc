/*
 * Computes air density from three stack values: the top is the humidity ratio, below it the
 * temperature, and deepest the air pressure. A program therefore pushes pressure first.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(33)]
	public class AirDensity : Instruction
	{
		public AirDensity(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var humidity_ratio = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();
			var air_pressure = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.AirDensity(temperature, humidity_ratio, air_pressure));
		}
	}
}
