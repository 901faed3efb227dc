namespace Braretix.Emulator.Device.Configuration.Common
{
    /// <summary>
    /// Base instance numbers for BACnet objects of each module kind; the values differ so the
    /// ranges for each kind can be told apart.
    /// </summary>
    public class Utils
    {
        /// <summary>
        /// The instance index for a Bacnet Ip Light and sunblind module
        /// </summary>
        public const int BacnetIPLightAndSunblindModuleInstanceIndex = 8000;

        /// <summary>
        /// The instance index for a Bacnet mstp Light and sunblind module
        /// </summary>
        public const int BacnetMstpLightAndSunblindModuleInstanceIndex = 2000;

        /// <summary>
        /// The instance index for a Bacnet mstp sunblind output module
        /// </summary>
        public const int BacnetMstpSunblindOutputModuleInstanceIndex = 3000;

        /// <summary>
        /// The instance index for a smart sensor
        /// </summary>
        public const int SmartSensorInstanceIndex = 5000;

    }
}
