/*
 * Pops a timer index from the top, then a value, then a start flag from the deepest slot. When the
 * flag is set, it looks up the timer resource through the emulator's ResourceManager and sets its
 * value.
 */
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.Common;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(73)]
	public class SetTimer : Instruction
	{
		public SetTimer(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			var index = this.Engine.PopValueFromStack();
			var value = this.Engine.PopValueFromStack();
			var start = this.Engine.PopValueFromStack();

			// All three values are popped even when the flag is 0. A NaN flag is not equal to 0,
			// so it also proceeds.
			if (start != 0)
			{
				var timerResource = this.Engine.Emulator.GetService<ResourceManager>().GetResource<BaseTimerResource>((int)index);

				// If no timer exists at the truncated index, the lookup result is null and the
				// call is skipped.
				timerResource?.SetValue(value);
			}
		}
	}
}
