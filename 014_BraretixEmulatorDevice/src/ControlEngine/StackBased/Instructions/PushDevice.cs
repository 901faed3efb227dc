using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(21)]
	public class PushDevice : Instruction
	{
		/// <summary>
		/// Gets the type of the device to push the value from.
		/// </summary>
		/// <value>The type of the device to push the value from.</value>
		public int DeviceType => this.m_DeviceType;

		/// <summary>
		/// The type of the device to push the value from.
		/// </summary>
		private int m_DeviceType;

		public PushDevice(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			this.m_DeviceType = this.Engine.ReadMemoryDeviceTypeParameterFromStream(stream);
		}

		public override void Execute()
		{
			// Replaces the popped element index with that element's value, so stack depth is
			// unchanged; the index truncates toward zero.
			this.Engine.PushValueToStack(this.Engine.ReadMemoryElementValue(this.DeviceType, (int)this.Engine.PopValueFromStack()));
		}
	}
}
