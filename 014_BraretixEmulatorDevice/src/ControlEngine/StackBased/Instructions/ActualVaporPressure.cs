/*
 * Pops relative humidity from the top and temperature from beneath it. It then pushes the
 * Psychrometric actual vapor pressure for those inputs, multiplied by the fixed factor 7.5006156.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(35)]
	public class ActualVaporPressure : Instruction
	{
		public ActualVaporPressure(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var relative_humidity = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack(7.5006156f * Psychrometric.ActualVaporPressure(temperature, relative_humidity));
		}
	}
}
