/*
 * Applies a linear scale and offset to one stack value in place. The index, multiplier and offset
 * come from the instruction stream, and the value is popped and pushed back through the same
 * index.
 */
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(75)]
	public class Conversion : Instruction
	{
		private int m_Index;
		private float m_Multiplier;
		private float m_Offset;

		public Conversion(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The three parameters must be read in this stream order: index, multiplier, offset.
			this.m_Index = this.Engine.ReadStackPointerParameterFromStream(stream);
			this.m_Multiplier = this.Engine.ReadSingleValueParameterFromStream(stream);
			this.m_Offset = this.Engine.ReadSingleValueParameterFromStream(stream);
		}

		public override void Execute()
		{
			float value = this.Engine.PopValueFromStack(this.m_Index);
			// For example, a value of 10 with multiplier 2 and offset 3 becomes 23.
			value = (value * this.m_Multiplier) + this.m_Offset;
			this.Engine.PushValueToStack(this.m_Index, value);
		}
	}
}
