namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	/// <summary>
	/// Takes three values like the other psychrometric instructions (the air pressure is not used
	/// by this formula) and pushes the absolute humidity.
	/// </summary>
	[InstructionCode(31)]
	public class AbsoluteHumidity : Instruction
	{
		public AbsoluteHumidity(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var relative_humidity = this.Engine.PopValueFromStack();
			var temperature = this.Engine.PopValueFromStack();
			this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(Psychrometric.AbsoluteHumidity(temperature, relative_humidity));
		}
	}
}
