/*
 * Serves a timer's count, enable flag and reset to the IP control engine as memory elements. Reads
 * return the stored count scaled into the configured time base, while writes store the number
 * without that scaling.
 */
namespace Braretix.Emulator.Device.Configuration.IP
{
	using System;

	using Common;
	using ControlEngine.IP;
	using ControlEngine.StackBased;
	using DeviceEmulators;
	using DeviceEmulators.IP;

	[MemoryElementSupport(IPMemoryElement.Timer, IPMemoryElement.TimerEnable, IPMemoryElement.TimerReset)]
	[IPResourceCharacteristics("Timer")]
	[SupportedEmulator(typeof(IPDeviceEmulator))]
	public class IPTimer
		: BaseTimerResource, IMemoryElementReadableResource, IMemoryElementWritableResource
	{

		#region Constructors

		public IPTimer(ResourceManager manager) : base(manager) { }

		#endregion



		public float ReadMemoryElementValue(int memoryElementType)
		{
			switch ((IPMemoryElement)memoryElementType)
			{
				case IPMemoryElement.Timer:

					// When the time base is Minutes, a stored 120 reads back as 2. When it is
					// Hours, 7200 reads back as 2. An unrecognised base returns the raw value.
					switch (TimeBase.Value)
					{
						case TimerTimeBase.Seconds:
							return Value.Value;
						case TimerTimeBase.Minutes:
							return Value.Value / 60;
						case TimerTimeBase.Hours:
							return Value.Value / 3600;
						case TimerTimeBase.Days:
							return Value.Value / (3600 * 24);
						default:
							return Value.Value;
					}

				case IPMemoryElement.TimerEnable:
					return Convert.ToSingle(Enabled.Value);
				default:
					return float.NaN;
			}
		}

		public void WriteMemoryElementValue(int memoryElementType, float value)
		{
			switch ((IPMemoryElement)memoryElementType)
			{
				case IPMemoryElement.Timer:
					// The written number is truncated and stored without time-base scaling, so it
					// reads back divided again when the base is not Seconds.
					Value.Value = (int)value;
					break;

				case IPMemoryElement.TimerEnable:
					// NaN is mapped to 0 here so that it disables the timer, because
					// Convert.ToBoolean would turn NaN into true.
					if(float.IsNaN(value))
						value = 0;

					Enabled.Value = Convert.ToBoolean(value);
					break;

				case IPMemoryElement.TimerReset:
					// The written value is ignored, and any reset write clears the count.
					// Unhandled types are ignored without error.
					Value.Value = 0;
					break;
			}
		}
	}

}
