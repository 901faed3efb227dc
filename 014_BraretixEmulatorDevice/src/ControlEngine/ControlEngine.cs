/*
 * Abstract emulator service that adds program loading: subclasses implement LoadProgram and call
 * OnProgramLoaded once a program is in place, which raises ProgramLoaded for any subscribers.
 */
#region Imports

using System;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Rest;
#endregion

namespace Braretix.Emulator.Device.ControlEngine
{
    public abstract class ControlEngine : EmulatorService
    {
        #region Constructor

        protected ControlEngine(DeviceEmulator emulator)
            : base(emulator)
        {
        }

        #endregion

        #region Interface

        public abstract void LoadProgram();
        #endregion

        #region Events

        public event EventHandler ProgramLoaded;

        protected void OnProgramLoaded(EventArgs e)
        {
            // With no subscribers the null-conditional call does nothing, so raising is always
            // safe to attempt.
            ProgramLoaded?.Invoke(this, e);
        }

        #endregion
    }
}
