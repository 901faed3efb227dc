/*
 * Pops relative humidity from the top, then temperature, then air pressure from the deepest slot.
 * It pushes the humidity ratio computed from them, passing temperature, humidity and pressure in
 * that order.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(32)]
	public class HumidityRatio : Instruction
	{
		public HumidityRatio(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var relative_humidity = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();
			var air_pressure = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.HumidityRatio(temperature, relative_humidity, air_pressure));
		}
	}
}
