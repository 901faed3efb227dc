/*
 * Signal categories; Disconnected has value 0 and so is the default.
 */
namespace Braretix.Emulator.Device.Configuration.Common
{
    public enum SignalCategoryEnum
    {
        Disconnected,
        Analog,
        Binary,
        MultiState
    }
}
