using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(42)]
	public class GetScanTime : Instruction
	{
		/// <summary>
		/// Gets the units of time for the scan time.
		/// </summary>
		/// <value>The units of time for the scan time.</value>
		public int TimeUnits => this.m_TimeUnits;

		/// <summary>
		/// The units of time for the scan time.
		/// </summary>
		private int m_TimeUnits;

		public GetScanTime(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			this.m_TimeUnits = stream.ReadByte();
		}

		public override void Execute()
		{
			// Unit code 1 divides the scan time by 1000; any other code, including -1 from
			// ReadByte at end of stream, pushes it unchanged.
			if (this.m_TimeUnits == 1)
			{
				this.Engine.PushValueToStack(this.Engine.CurrentScanTime / 1000);
			}
			else
			{
				this.Engine.PushValueToStack(this.Engine.CurrentScanTime);
			}
		}
	}
}
