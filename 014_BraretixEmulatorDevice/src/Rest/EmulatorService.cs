using System;
using Braretix.Emulator.Device.DeviceEmulators;
using Ninject;
using Braretix.Emulator.Device.Model.Services;

namespace Braretix.Emulator.Device.Rest
{
    /// <summary>
    /// Abstract class to create a new Emulator service.
    /// </summary>
    public abstract class EmulatorService :IEmulatorService
    {
        public event EventHandler Started;
        public event EventHandler Stopped;

        #region Properties

        #region SHARED METHODS

        /// <summary>
        /// Gets the emulator instance.
        /// </summary>
        public DeviceEmulator Emulator { get; private set; }

        #endregion

        #endregion

        #region Construction 

        /// <summary>
        /// Initializes a new instance of the <see cref="EmulatorService"/> class.
        /// </summary>
        /// <param name="emulator">The emulator</param>
        protected EmulatorService(DeviceEmulator emulator)
        {
            Emulator = emulator;
        }

        #endregion

        #region SHARED METHODS

        /// <summary>
        /// Start the emulator service.
        /// </summary>
        public void Start()
        {
            if (!Running && CanStart())
            {
                this.InternalStart();
                Running = true;
                if (this.Started != null)
                    this.Started(this, EventArgs.Empty);

            }
        }

        /// <summary>
        /// Gets a flag that tells if we can start the service or not.
        /// </summary>
        protected virtual bool CanStart()
        {
            return true;
        }

        /// <summary>
        /// Start the service after basic checks. 
        /// </summary>
        /// <remarks>
        /// Use the Run method.
        /// </remarks>
        protected virtual void InternalStart()
        {
        }

        /// <summary>
        /// Stop the emulator service.
        /// </summary>
        public void Stop()
        {
            if (Running)
            {
                try
                {
                    this.InternalStop();
                }
                finally
                {
                    Running = false;
                    if (this.Stopped != null)
                        this.Stopped(this, EventArgs.Empty);
                }

            }
        }

        /// <summary>
        /// Stops the internal stop.
        /// </summary>
        protected virtual void InternalStop()
        {
        }

        /// <summary>
        /// Gets a value to indicate if the emulator service is running.
        /// </summary>
        public bool Running { get; private set; }

        #endregion
    }
}
