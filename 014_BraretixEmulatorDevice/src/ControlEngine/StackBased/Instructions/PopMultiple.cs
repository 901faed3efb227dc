using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(76)]
	public class PopMultiple : Instruction
	{
		/// <summary>
		/// Gets the number of values to pop from the stack.
		/// </summary>
		/// <value>The number of values to pop from the stack.</value>
		public int Count => this.m_Count;

		/// <summary>
		/// Gets the type of the device on which to pop values.
		/// </summary>
		/// <value>The type of the device on which to pop values.</value>
		public int DeviceType => this.m_DeviceType;

		/// <summary>
		/// The number of values to pop from the stack.
		/// </summary>
		private int m_Count;

		/// <summary>
		/// The type of the device on which to pop values.
		/// </summary>
		private int m_DeviceType;

		public PopMultiple(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The device type comes first in the stream, then the count.
			this.m_DeviceType = this.Engine.ReadStackByteValueParameterFromStream(stream);
			// The count is stored minus one, so an encoded 0 discards one value and zero pops
			// cannot be encoded.
			this.m_Count = this.Engine.ReadStackByteValueParameterFromStream(stream) + 1;
		}

		public override void Execute()
		{
			for (int i = 0; i < this.Count; ++i)
			{
				// Popped values are discarded, and each pop passes DeviceType as the index.
				this.Engine.PopValueFromStack(this.DeviceType);
			}
		}
	}
}
