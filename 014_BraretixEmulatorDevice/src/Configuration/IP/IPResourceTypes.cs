namespace Braretix.Emulator.Device.Configuration.IP
{
    /// <summary>
    /// Main memory element of the IP value resources
    /// </summary>
    public enum IPResourceTypes
    {
        AnalogValue = 0,
    }
}
