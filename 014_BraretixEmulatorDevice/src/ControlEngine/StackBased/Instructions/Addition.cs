/*
 * Pops the top two stack values and pushes their sum. Addition is commutative, so the pop order
 * does not change the result.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(0)]
	public class Addition : Instruction
	{
		public Addition(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void Execute()
		{
			this.Engine.PushValueToStack(this.Engine.PopValueFromStack() + this.Engine.PopValueFromStack());
		}
	}
}
