/*
 * Pops relative humidity from the top and temperature from below it, then pushes the dew point
 * that Psychrometric.DewPointTemperature computes from them.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(28)]
	public class DewPoint : Instruction
	{
		public DewPoint(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var relative_humidity = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.DewPointTemperature(temperature, relative_humidity));
		}
	}
}
