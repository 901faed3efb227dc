using Braretix.Emulator.Device.DeviceEmulators;
using Ninject;

namespace Braretix.Emulator.Device.Rest
{
    /// <summary>
    /// Rest service
    /// </summary>
    public class RestService : EmulatorService
    {
        #region Construction and Initialization

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="emulator">The emulator</param>
        public RestService(DeviceEmulator emulator) : base(emulator)
        {
        }

        #endregion

        #region SHARED METHODS

        /// <summary>
        /// Start the service 
        /// </summary>
        protected override void InternalStart()
        {
            var server = new RestServer();
            server.Run();
        }

        #endregion
    }
}
