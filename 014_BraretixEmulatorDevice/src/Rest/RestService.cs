using Braretix.Emulator.Device.DeviceEmulators;
using Ninject;

namespace Braretix.Emulator.Device.Rest
{
    /// <summary>
    /// Rest service
    /// </summary>
    public class RestService : EmulatorService
    {
        private RestServer m_Server;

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
            m_Server = new RestServer();
            m_Server.Run();
        }

        /// <summary>
        /// Stop the service
        /// </summary>
        protected override void InternalStop()
        {
            m_Server.Stop();
            m_Server = null;
        }

        #endregion
    }
}
