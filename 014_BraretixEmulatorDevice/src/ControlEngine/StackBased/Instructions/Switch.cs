using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(47)]
	public class Switch : Instruction
	{
		/// <summary>
		/// Gets the number of values available for selection.
		/// </summary>
		/// <value>The number of values available for selection.</value>
		public int NumberOfValues => this.m_NumberOfValues;

		/// <summary>
		/// The number of values available for selection.
		/// </summary>
		private int m_NumberOfValues;

		public Switch(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		/// <summary>
		/// The selector lies NumberOfValues deep, with candidate 0 pushed right after it and the
		/// last candidate on top. The pick must be read before the N+1 slots are removed.
		/// </summary>
		public override void Execute()
		{
			// Get the value to branch on.
			int options = (int)this.Engine.GetValueFromStack(this.NumberOfValues);

			// Make it a valid index.
			if (options < 0)
			{
				options = 0;
			}
			// A selector of 7 with three values clamps to 2, the last candidate; fractions
			// truncate toward zero.
			if (options >= this.NumberOfValues)
			{
				options = this.NumberOfValues - 1;
			}

			// Get the value.
			var value = this.Engine.GetValueFromStack((this.NumberOfValues - options) - 1);

			// Remove stack values for this instruction.
			this.Engine.RemoveValuesFromStack(this.NumberOfValues + 1);

			// Put the selected value on the top of the stack.
			this.Engine.PushValueToStack(value);
		}

		public override void ReadParameters(Stream stream)
		{
			// The number of candidates is read as a stack pointer parameter.
			this.m_NumberOfValues = this.Engine.ReadStackPointerParameterFromStream(stream);
		}
	}
}
