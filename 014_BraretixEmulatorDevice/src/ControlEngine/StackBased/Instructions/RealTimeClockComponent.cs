/*
 * Codes a real-time clock field; no member uses 1, so Month is 2, not 1.
 */
namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    public enum RealTimeClockComponent
    {
        Year = 0,
	    Month = 2,
        Day = 3,
        Hour = 4,
        Minute = 5,
        Second = 6,
        DayOfWeek = 7,
    }
}
