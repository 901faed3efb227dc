using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(18)]
	public class PopDevice : Instruction
	{
		/// <summary>
		/// Gets the type of the device to pop the value from.
		/// </summary>
		/// <value>The type of the device to pop the value from.</value>
		public int DeviceType => this.m_DeviceType;

		/// <summary>
		/// The type of the device to pop the value from.
		/// </summary>
		private int m_DeviceType;

		public PopDevice(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			this.m_DeviceType = this.Engine.ReadMemoryDeviceTypeParameterFromStream(stream);
		}

		public override void Execute()
		{
			// Arguments evaluate left to right, so the element index is popped from the top before
			// the value beneath it; swapping them reverses the operands.
			this.Engine.WriteMemoryElementValue(this.DeviceType, (int)this.Engine.PopValueFromStack(), this.Engine.PopValueFromStack());
		}
	}
}
