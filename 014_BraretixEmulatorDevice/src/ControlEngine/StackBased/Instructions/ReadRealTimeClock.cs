/*
 * Pushes one component of the local current date and time, chosen by a parameter read from the
 * instruction stream.
 */
using System;
using System.IO;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
	[InstructionCode(41)]
	public class ReadRealTimeClock : Instruction
	{
		/// <summary>
		/// Gets the clock component to read.
		/// </summary>
		/// <value>The clock component to read.</value>
		public RealTimeClockComponent Component => this.m_Component;

		/// <summary>
		/// This is the component selected in ReadParameters and switched on in Execute.
		/// </summary>
		private RealTimeClockComponent m_Component;

		public ReadRealTimeClock(StackBasedControlEngine engine, int address)
			: base(engine, address)
		{
		}

		public override void ReadParameters(Stream stream)
		{
			// The raw parameter value is cast directly to RealTimeClockComponent without a range
			// check.
			this.m_Component = (RealTimeClockComponent)this.Engine.ReadMemoryDeviceTypeParameterFromStream(stream);
		}

		public override void Execute()
		{
			// A component that matches no case pushes nothing, so the stack is left one value
			// shorter than the other cases leave it.
			switch (this.Component)
			{
				case RealTimeClockComponent.Year:
					this.Engine.PushValueToStack(DateTime.Now.Year);
					break;
				case RealTimeClockComponent.Month:
					this.Engine.PushValueToStack(DateTime.Now.Month);
					break;
				case RealTimeClockComponent.Day:
					this.Engine.PushValueToStack(DateTime.Now.Day);
					break;
				case RealTimeClockComponent.DayOfWeek:
					// The DayOfWeek enum gives Sunday as 0 through Saturday as 6.
					this.Engine.PushValueToStack((int)DateTime.Now.DayOfWeek);
					break;
				case RealTimeClockComponent.Hour:
					this.Engine.PushValueToStack(DateTime.Now.Hour);
					break;
				case RealTimeClockComponent.Minute:
					this.Engine.PushValueToStack(DateTime.Now.Minute);
					break;
				case RealTimeClockComponent.Second:
					this.Engine.PushValueToStack(DateTime.Now.Second);
					break;
			}
		}
	}
}
