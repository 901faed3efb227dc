namespace Braretix.Emulator.Device.Configuration.MSTP
{
    /// <summary>
    /// Main memory element of the MS/TP resources
    /// </summary>
    public enum BacnetMstpObject
    {
        AnalogValue = 0,
        BinaryValue = 4,
        /// <summary>
        /// The rotation slot, read as the present value
        /// </summary>
        SunblindOutput = 142,
    }

    /// <summary>
    /// Flag values the MS/TP resources report
    /// </summary>
    public enum BacnetMstpResourceFlags
    {
        NotOverridden = 0,
    }

    /// <summary>
    /// State of a sunblind
    /// </summary>
    public enum SunblindState
    {
        Up = 0,
    }

    /// <summary>
    /// Vendor reliability values (the first vendor code, 64, onwards)
    /// </summary>
    public enum BacnetReliability
    {
        Weakparameter = 64,
    }
}
