/*
 * Pops a temperature and pushes the Psychrometric saturation vapor pressure for it, multiplied by
 * the same fixed factor 7.5006156 used by ActualVaporPressure.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(34)]
	public class SaturationVaporPressure : Instruction
	{
		public SaturationVaporPressure(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var temperature = this.Engine.PopValueFromStack();
			this.Engine.PushValueToStack(7.5006156f * Psychrometric.SaturationVaporPressure(temperature));
		}
	}
}
