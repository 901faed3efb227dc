/*
 * Numbered from 1, so a default value of 0 matches no member.
 */
namespace Braretix.Emulator.Device.Configuration.Common
{
    public enum SaturationState
    {
        NotSaturated = 1,
        SaturatedLow,
        SaturatedHigh
    };
}
