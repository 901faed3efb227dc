using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(79)]
	public class Weather : Instruction
	{
		/// <summary>
		/// Gets the type of the weather data to request.
		/// </summary>
		/// <value>The type of the weather data to request.</value>
		public int DataType => this.m_DataType;

		/// <summary>
		/// The type of the weather data to request.
		/// </summary>
		private int m_DataType;

		public Weather(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The data type is read as a 16-bit value parameter.
			this.m_DataType = this.Engine.ReadInt16ValueParameterFromStream(stream);
		}

		/// <summary>
		/// Pops the time operand and always pushes NaN, so stack depth is unchanged.
		/// </summary>
		public override void Execute()
		{
			var time = this.Engine.PopValueFromStack();

			this.Engine.PushValueToStack(float.NaN);
		}
	}
}
